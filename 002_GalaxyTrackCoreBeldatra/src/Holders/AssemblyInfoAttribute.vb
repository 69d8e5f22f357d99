Namespace Holders
  ''' <summary>
  ''' Friend attribute usable only inside its own assembly; applying it requires one string
  ''' argument.
  ''' </summary>
  Friend Class AssemblyInfoAttribute
    Inherits Attribute

    Public Sub New(str As String)

    End Sub

  End Class

End Namespace
