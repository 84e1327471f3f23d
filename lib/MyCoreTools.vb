Namespace MyCoreTools

    ''' <summary>
    ''' The parameters handed to a page or control; Item(key) is Nothing for a key that is absent.
    ''' </summary>
    Public Class ParamsBox
        Inherits System.Collections.Specialized.NameValueCollection
    End Class

    Public Class EnumFun
        Public Enum PageAction
            View = 0
            Add = 1
            Edit = 2
        End Enum
    End Class

End Namespace
