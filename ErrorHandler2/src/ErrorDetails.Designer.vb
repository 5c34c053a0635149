Namespace My.Resources

    ''' <summary>
    ''' Typed access to the strings of ErrorDetails.resx. Each lookup follows the current UI culture
    ''' (ErrorDetails.de.resx for German).
    ''' </summary>
    Friend Class ErrorDetails

        Private Shared rm As Global.System.Resources.ResourceManager

        Friend Shared ReadOnly Property ResourceManager As Global.System.Resources.ResourceManager
            Get
                If rm Is Nothing Then rm = New Global.System.Resources.ResourceManager("ErrorHandler2.ErrorDetails", GetType(ErrorDetails).Assembly)
                Return rm
            End Get
        End Property

        Friend Shared ReadOnly Property ApplicationAssemblyBuildDate As String
            Get
                Return ResourceManager.GetString("ApplicationAssemblyBuildDate")
            End Get
        End Property

        Friend Shared ReadOnly Property ApplicationAssemblyVersion As String
            Get
                Return ResourceManager.GetString("ApplicationAssemblyVersion")
            End Get
        End Property

        Friend Shared ReadOnly Property ApplicationDomain As String
            Get
                Return ResourceManager.GetString("ApplicationDomain")
            End Get
        End Property

        Friend Shared ReadOnly Property ApplicationInformation As String
            Get
                Return ResourceManager.GetString("ApplicationInformation")
            End Get
        End Property

        Friend Shared ReadOnly Property ApplicationName As String
            Get
                Return ResourceManager.GetString("ApplicationName")
            End Get
        End Property

        Friend Shared ReadOnly Property ApplicationVersion As String
            Get
                Return ResourceManager.GetString("ApplicationVersion")
            End Get
        End Property

        Friend Shared ReadOnly Property CustomerInformation As String
            Get
                Return ResourceManager.GetString("CustomerInformation")
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorMailFailure As String
            Get
                Return ResourceManager.GetString("ErrorMailFailure")
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorMailSuccessful As String
            Get
                Return ResourceManager.GetString("ErrorMailSuccessful")
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorMessage As String
            Get
                Return ResourceManager.GetString("ErrorMessage")
            End Get
        End Property

        Friend Shared ReadOnly Property ExceptionInformation As String
            Get
                Return ResourceManager.GetString("ExceptionInformation")
            End Get
        End Property

        Friend Shared ReadOnly Property ExceptionInnerException As String
            Get
                Return ResourceManager.GetString("ExceptionInnerException")
            End Get
        End Property

        Friend Shared ReadOnly Property ExceptionMessage As String
            Get
                Return ResourceManager.GetString("ExceptionMessage")
            End Get
        End Property

        Friend Shared ReadOnly Property ExceptionSource As String
            Get
                Return ResourceManager.GetString("ExceptionSource")
            End Get
        End Property

        Friend Shared ReadOnly Property ExceptionTargetSite As String
            Get
                Return ResourceManager.GetString("ExceptionTargetSite")
            End Get
        End Property

        Friend Shared ReadOnly Property ExceptionType As String
            Get
                Return ResourceManager.GetString("ExceptionType")
            End Get
        End Property

        Friend Shared ReadOnly Property License As String
            Get
                Return ResourceManager.GetString("License")
            End Get
        End Property

        Friend Shared ReadOnly Property RetailerName As String
            Get
                Return ResourceManager.GetString("RetailerName")
            End Get
        End Property

        Friend Shared ReadOnly Property StackTrace As String
            Get
                Return ResourceManager.GetString("StackTrace")
            End Get
        End Property

        Friend Shared ReadOnly Property SystemTime As String
            Get
                Return ResourceManager.GetString("SystemTime")
            End Get
        End Property

        Friend Shared ReadOnly Property UnhandledExceptionAction As String
            Get
                Return ResourceManager.GetString("UnhandledExceptionAction")
            End Get
        End Property

        Friend Shared ReadOnly Property UnhandledExceptionMeaning As String
            Get
                Return ResourceManager.GetString("UnhandledExceptionMeaning")
            End Get
        End Property

        Friend Shared ReadOnly Property UnhandledExceptionMessage As String
            Get
                Return ResourceManager.GetString("UnhandledExceptionMessage")
            End Get
        End Property

    End Class

End Namespace
