''' <summary>
''' Remembers which command owns pending follow-up work, such as drafts to open. BeforeCommandRun
''' records the id about to run, ActivateActions claims it, and IsPostActionsNeeded is true only
''' when a nonzero claimed id equals the id passed in. After BeforeCommandRun(5) and
''' ActivateActions, 5 gives True and 6 gives False. Zero means no owner. ClearActions resets the id
''' and the flag, and empties the same draft list instance.
''' </summary>
Public Class PostActionInfo
    Public Sub New()
        DoPostAction = False
        DraftsToOpen = New List(Of String)
    End Sub
    Public Overrides Function ToString() As String
        Return IIf(_MyId = 0, String.Format("No PostAction for {0}", _MyId), String.Format("PostAction for {0}", _MyId)).ToString
    End Function

    Private _ActiveId As Integer
    Private _MyId As Integer

    Private _DoPostAction As Boolean
    Private _DraftsToOpen As List(Of String)

    Public Sub BeforeCommandRun(CommandId As Integer)
        _ActiveId = CommandId
    End Sub
    Public Sub ActivateActions()
        _MyId = _ActiveId
    End Sub
    Public Sub ClearActions()
        _MyId = 0
        Me.DoPostAction = False
        DraftsToOpen.Clear()
    End Sub
    Public Function IsPostActionsNeeded(LastCommandID As Integer) As Boolean
        Return _MyId <> 0 And _MyId = LastCommandID
    End Function
    Public Property DoPostAction As Boolean
        Get
            Return _DoPostAction
        End Get
        Set(value As Boolean)
            _DoPostAction = value
        End Set
    End Property
    Public Property DraftsToOpen As List(Of String)
        Get
            Return _DraftsToOpen
        End Get
        Set(value As List(Of String))
            _DraftsToOpen = value
        End Set
    End Property
End Class
