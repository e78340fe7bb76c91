''' <summary>
''' Declares a public class that currently holds no fields, methods or behavior.
''' </summary>
Public Class MainEXM

End Class
