Namespace HelpersAutoprov
    Public Class enuNinjaTools
        Public Enum TrueFalse
            ''' <summary>
            ''' Brackets let the keyword True serve as a member name.
            ''' </summary>
            [True] = 1
        End Enum
    End Class
End Namespace
