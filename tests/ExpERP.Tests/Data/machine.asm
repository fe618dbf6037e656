# The top assembly: the cover plate, the bracket used twice, a bolt shown as reference in
# drawings, and the frame sub-assembly.
assembly documentnumber=A-100 revision=C title=Machine
occurrence file=plate.psm
occurrence file=bracket.par
occurrence file=bracket.par
occurrence file=bolt.par
occdata reference=1
occurrence file=frame.asm
