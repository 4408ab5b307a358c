''' <summary>
''' A public class type; this declaration gives it no members.
''' </summary>
Public Class clsPmsErrorLog
End Class
