''' <summary>
''' Declares an empty public class with no members.
''' </summary>
Public Class Class1

End Class
