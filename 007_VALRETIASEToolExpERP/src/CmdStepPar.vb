''' <summary>
''' A step function handed to a step controller as a parameter (a delegate of any signature).
''' </summary>
Class CmdStepPar
    Friend Sub New(ByVal StepFunction As [Delegate])
        Me.StepFunction = StepFunction
    End Sub

    Friend ReadOnly Property StepFunction As [Delegate]
End Class

Partial Class CmdStepController
    ''' <summary>The step parameters registered for every step of the command.</summary>
    Friend ReadOnly Property DefaultPars As New List(Of CmdStepPar)

    Friend Sub AddDefaultPar(ByVal Par As CmdStepPar)
        DefaultPars.Add(Par)
    End Sub
End Class
