# The bracket and the holder, to be joined at their coordinate systems Mount.
assembly documentnumber=A-300 revision=A title=Fixture
occurrence file=bracket.par
occurrence file=holder.par
