Namespace HelpersAutoprov
    Public Class enuNinjaTools
        Public Enum TrueFalse
            [False] = 0
            [True] = 1
        End Enum
    End Class
End Namespace
