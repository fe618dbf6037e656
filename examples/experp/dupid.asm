# Two different parts with the same identifier P-100 (bracket.par and bracket2.par): the tool
# asks whether to write the files anyway.
assembly documentnumber=A-900 revision=A title="Duplicate ids"
occurrence file=bracket.par
occurrence file=bracket2.par
