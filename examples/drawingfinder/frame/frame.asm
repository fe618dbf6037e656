# Sub-assembly: a frame with a rail and a bracket (the same bracket as the top assembly's).
assembly documentnumber=F-400 revision=A title="Frame"
occurrence file=rail.par quantity=2
occurrence file=../parts/bracket.par quantity=1
