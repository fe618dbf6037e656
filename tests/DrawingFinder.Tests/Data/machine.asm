# Drawing Finder example: an assembly with two parts (a bracket twice) and a sub-assembly.
assembly documentnumber=M-100 revision=B title="Machine"
occurrence file=parts/bracket.par quantity=1
occurrence file=parts/bracket.par quantity=1
occurrence file=parts/cover.psm quantity=1
occurrence file=frame/frame.asm quantity=1
