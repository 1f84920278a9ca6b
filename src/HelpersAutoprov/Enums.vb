Namespace HelpersAutoprov
    Public Class Enums
        Public Enum MessageTypes
            NotSet = 0
        End Enum

        ''' <summary>
        ''' The paramsType column of the params table.
        ''' </summary>
        Public Enum ParamsTypes
            Params = 0
            ErrorParams = 1
            EditorCustomParams = 9
        End Enum

        ''' <summary>
        ''' NotSet is the value a skip item keeps when its text names no member.
        ''' </summary>
        Public Enum SkipListValue
            NotSet = 0
            ALWAYS = 1
        End Enum
    End Class
End Namespace
