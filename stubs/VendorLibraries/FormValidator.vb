' Stand-in for the maker's NorthernApex.Windows.Forms.FormValidator: checks text boxes as they
' change and on demand, marking a failing box with its message.
Imports System.Text.RegularExpressions

Namespace NorthernApex.Windows.Forms
  Public Class FormValidator
    Public Delegate Sub ControlValidatedDelegate(control As Control, isValid As Boolean)
    ''' <summary>Raised each time one control is checked.</summary>
    Public Event ControlValidated As ControlValidatedDelegate

    Private ReadOnly mRules As New Dictionary(Of Control, Func(Of String, Boolean))
    Private ReadOnly mMessages As New Dictionary(Of Control, String)
    Private ReadOnly mErrors As New ErrorProvider()

    Public Shared Function Create() As FormValidator
      Return New FormValidator()
    End Function

    ''' <summary>Shows InitialValue in the box; its text must then match Pattern.</summary>
    Public Sub AddRegexValidation(Box As TextBox, InitialValue As String, Pattern As String, Message As String, Required As Boolean)
      Box.Text = InitialValue
      AddRule(Box, Message, Required, Function(text) Regex.IsMatch(text, Pattern))
    End Sub

    ''' <summary>The box must hold a dotted IPv4 address, each part 0 to 255.</summary>
    Public Sub AddIPAddressValidation(Box As TextBox, Required As Boolean)
      AddRule(Box, "Valid IP address required", Required,
              Function(text) Regex.IsMatch(text, "^\d{1,3}(\.\d{1,3}){3}$") AndAlso
                             text.Split("."c).All(Function(part) Integer.Parse(part) <= 255))
    End Sub

    ''' <summary>Checks every control; True when all pass.</summary>
    Public Function EvaluateValidity() As Boolean
      Dim allValid As Boolean = True
      For Each box As Control In mRules.Keys
        allValid = Validate(box) And allValid
      Next
      Return allValid
    End Function

    Private Sub AddRule(Box As TextBox, Message As String, Required As Boolean, Test As Func(Of String, Boolean))
      ' An empty box passes only when the field is optional.
      mRules(Box) = Function(text) If(text.Length = 0, Not Required, Test(text))
      mMessages(Box) = Message
      AddHandler Box.TextChanged, Sub() Validate(Box)
    End Sub

    Private Function Validate(Box As Control) As Boolean
      Dim valid As Boolean = mRules(Box)(Box.Text.Trim())
      mErrors.SetError(Box, If(valid, "", mMessages(Box)))
      RaiseEvent ControlValidated(Box, valid)
      Return valid
    End Function
  End Class
End Namespace
