# A sub-assembly: one bracket and two bolts.
assembly documentnumber=A-110 revision=A title=Frame
occurrence file=bracket.par
occurrence file=bolt.par
occurrence file=bolt.par
