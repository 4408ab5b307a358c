' Stands in for Microsoft.VisualBasic.Compatibility.VB6.LabelArray (a VB6 control array of labels); the program only declares a field of it.
Namespace Global.Microsoft.VisualBasic.Compatibility.VB6
    Public Class LabelArray
    End Class
End Namespace
