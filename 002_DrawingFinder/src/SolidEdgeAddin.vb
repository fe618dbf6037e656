''' <summary>
''' Wraps either a Solid Edge add-in or an application object. It exposes the major and maintenance
''' version numbers parsed from Application.Version, and typed views of the add-in obtained through
''' TryCast. Built from an add-in, the application is taken from that add-in. Built from an
''' application, there is no add-in, so every interface property returns Nothing. The version
''' properties throw when no application is held.
''' </summary>
Friend Class SolidEdgeAddin
    Private _application As SolidEdgeFramework_VALRETIA.Application = Nothing
    Private _addInInstance As SolidEdgeFramework_VALRETIA.AddIn = Nothing

#Region "Constructor"

    Friend Sub New(ByVal SEAddin As SolidEdgeFramework_VALRETIA.AddIn)
        _addInInstance = SEAddin
        If SEAddin IsNot Nothing Then
            ' TryCast gives Nothing if the add-in's Application is not this type, which leaves
            ' _application Nothing, so the version properties then throw
            ' InvalidOperationException.
            _application = TryCast(SEAddin.Application, SolidEdgeFramework_VALRETIA.Application)
        End If
    End Sub

    Friend Sub New(ByVal SEApplication As SolidEdgeFramework_VALRETIA.Application)
        _addInInstance = Nothing
        _application = SEApplication
    End Sub

#End Region

#Region "ApplicationVersion"

    Friend Overridable ReadOnly Property NativeResourcesDllPath() As String
        Get
            ' GetType() returns the runtime type, so a subclass declared in another assembly
            ' reports that assembly's location.
            Return Me.GetType().Assembly.Location
        End Get
    End Property

    ''' <summary>
    ''' The Solid Edge application instance
    ''' </summary>
    Public ReadOnly Property Application() As SolidEdgeFramework_VALRETIA.Application
        Get
            Return _application
        End Get
    End Property

    ''' <summary>
    ''' Get the major version of Solid Edge
    ''' or -1 if the major version couldn't be parsed.
    ''' </summary>
    ''' <exception cref="System.InvalidOperationException">Thrown if the Solid Edge application instance is null.</exception>
    Public ReadOnly Property SolidEdgeMainVersion() As Integer
        Get
            If _application Is Nothing Then
                Throw New System.InvalidOperationException("Application is null.")
            End If

            Dim main_version As Integer = 0
            ' For a version such as "20.1.3", the tokens are "20", "1" and "3", so the major
            ' version is 20.
            Dim tokens As String() = _application.Version.Split("."c)
            ' Split always returns at least one token, so tokens(0) exists. An empty version gives
            ' one empty token, which CInt rejects, so the result is -1.
            If tokens.Length >= 0 Then
                Try
                    main_version = CInt(tokens(0))
                Catch ex As System.Exception
                    ' Handle parse unsuccessful.
                    main_version = -1
                End Try
            End If

            Return main_version
        End Get
    End Property

    Public ReadOnly Property SolidEdgeMaintenancePack() As Integer
        Get
            If _application Is Nothing Then
                Throw New System.InvalidOperationException("Application is null.")
            End If

            Dim maintenance_version As Integer = 0
            Dim tokens As String() = _application.Version.Split("."c)
            ' With fewer than three tokens, such as "20.1", the result stays 0. So 0 means there
            ' is no maintenance part, and -1 means a third part that is not a number.
            If tokens.Length >= 3 Then
                Try
                    maintenance_version = CInt(tokens(2))
                Catch ex As System.Exception
                    ' Handle parse unsuccessful.
                    maintenance_version = -1
                End Try
            End If

            Return maintenance_version
        End Get
    End Property

#End Region

#Region "Interface pointers"

    ' For conversion to Edge Bar
    Public ReadOnly Property AddIn() As SolidEdgeFramework_VALRETIA.ISEAddIn
        Get
            ' Gives Nothing when the add-in does not implement the interface, or when the object
            ' was built from an application alone. The same holds for each interface property
            ' below.
            Return TryCast(_addInInstance, SolidEdgeFramework_VALRETIA.ISEAddIn)
        End Get
    End Property

    Public ReadOnly Property AddInEx() As SolidEdgeFramework_VALRETIA.ISEAddInEx
        Get
            Return TryCast(_addInInstance, SolidEdgeFramework_VALRETIA.ISEAddInEx)
        End Get
    End Property

    Public ReadOnly Property AddInEx2() As SolidEdgeFramework_VALRETIA.ISEAddInEx2
        Get
            Return TryCast(_addInInstance, SolidEdgeFramework_VALRETIA.ISEAddInEx2)
        End Get
    End Property

    Public ReadOnly Property EdgeBar() As SolidEdgeFramework_VALRETIA.ISolidEdgeBar
        Get
            Return TryCast(_addInInstance, SolidEdgeFramework_VALRETIA.ISolidEdgeBar)
        End Get
    End Property

    Public ReadOnly Property EdgeBarEx() As SolidEdgeFramework_VALRETIA.ISolidEdgeBarEx
        Get
            Return TryCast(_addInInstance, SolidEdgeFramework_VALRETIA.ISolidEdgeBarEx)
        End Get
    End Property

    ''' <summary>
    ''' Returns the second edition of the New Ribbon Interface for Solid Edge 2013 and up.
    ''' </summary>
    Public ReadOnly Property EdgeBarEx2() As SolidEdgeFramework_VALRETIA.ISolidEdgeBarEx2
        Get
            Return TryCast(_addInInstance, SolidEdgeFramework_VALRETIA.ISolidEdgeBarEx2)
        End Get
    End Property
#End Region
End Class
