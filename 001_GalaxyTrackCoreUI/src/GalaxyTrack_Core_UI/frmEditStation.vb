Imports System.ServiceModel
Imports System.Text.RegularExpressions

Imports NorthernApex.Windows.Forms

Namespace GalaxyTrack_Core_UI
Public Class frmEditStation
    ''' <summary>
    ''' The name must start with a letter, followed by up to 19 letters, digits, underscores or
    ''' hyphens. That is 20 characters in total, the same as the text box limit. A LAN turnstile
    ''' name (regLanTurnstilePattern) is taken as well.
    ''' </summary>
    Private Const regNamePattern As String = "^[A-Za-z][A-Za-z0-9_-]{0,19}$"
    Private Const regLanTurnstilePattern As String = "^0?188LIN[A-Za-z0-9]{2}$"

    Private _StnConfig As GalaxyTrackCoreServiceLibrary.StationMaster
    Private ReadOnly _StnList As List(Of GalaxyTrackCoreServiceLibrary.StationMaster)
    Private FormValidator As FormValidator
    Private _FormValidator As FormValidator

    Public Sub New(StnConfig As GalaxyTrackCoreServiceLibrary.StationMaster, _
                   StnList As List(Of GalaxyTrackCoreServiceLibrary.StationMaster))

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _StnConfig = StnConfig
        _StnList = StnList
    End Sub

    Public Property StnConfig As GalaxyTrackCoreServiceLibrary.StationMaster
        Get
            Return _StnConfig
        End Get
        Set(value As GalaxyTrackCoreServiceLibrary.StationMaster)
            _StnConfig = value
        End Set
    End Property

    ''' <summary>The line number shown in the form.</summary>
    Public Property LineNumber As String
        Get
            Return txtLineNumber.Text
        End Get
        Set(value As String)
            txtLineNumber.Text = value
        End Set
    End Property

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ' Set the window title according to if we are editing or creating.
        Dim messageMode As String
        ' A null entry means a new station is being added.
        If _StnConfig IsNot Nothing Then
            messageMode = "Edit"
        Else
            messageMode = "Add"
        End If
        Me.Text = messageMode & " Station"

        InitializeValidator()
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' The order matters here: field rules first, then duplicate checks against the other
        ' stations, and only then is the entry built. DialogResult is set last, so the caller
        ' never sees OK without a built entry.
        If FormValidator.EvaluateValidity() = True Then
            If ValidateStation() = True Then
                CreateStationConfig()
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' The designer sets this button's DialogResult to Cancel, so the caller receives Cancel.
        Me.Close()
    End Sub

#Region "Form Validation"

    Private Sub ControlValidated(control As Control, isValid As Boolean)
        ' The OK button follows the result of whichever control was validated most recently.
        btnOK.Enabled = isValid
    End Sub

    Private Sub InitializeValidator()
        FormValidator = NorthernApex.Windows.Forms.FormValidator.Create()

        AddHandler FormValidator.ControlValidated, AddressOf ControlValidated

        ' When adding, OK stays disabled until the validator reports a valid control. When
        ' editing, the existing values are assumed acceptable.
        btnOK.Enabled = _StnConfig IsNot Nothing
        ' This blank entry supplies the starting values for the validator when adding.
        Dim stationConfig As GalaxyTrackCoreServiceLibrary.StationMaster = New GalaxyTrackCoreServiceLibrary.StationMaster
        If _StnConfig IsNot Nothing Then
            stationConfig = _StnConfig
        End If

        ' A single digit is required, which matches the one-character limit on the text box.
        FormValidator.AddRegexValidation(txtLineNumber, stationConfig.LineNumber, "^\d$", "Valid number required", True)
        FormValidator.AddRegexValidation(txtName, stationConfig.Name, regNamePattern & "|" & regLanTurnstilePattern, "Valid station name required (max 20 characters)", True)
        txtIPAddress.Text = stationConfig.IPAddress
        FormValidator.AddIPAddressValidation(txtIPAddress, True)
    End Sub

    Private Function ValidateStation() As Boolean
        ' Make sure the LAN turnstile name is unique.
        Dim StationName As String = Trim(UCase(txtName.Text))
        Dim lanSuffix As String

        ' A name matching the LAN turnstile pattern is checked only against other turnstiles' lane
        ' suffixes, and this branch never runs the IP address uniqueness check.
        If Regex.Match(StationName, regLanTurnstilePattern).Success Then

            ' LAN turnstiles have their last two characters as lane number.
            lanSuffix = StationName.Substring(StationName.Length - 2)

            ' Check all stations for duplicates.
            For Each Stn As GalaxyTrackCoreServiceLibrary.StationMaster In _StnList
                Dim checkName As String

                ' Skip this station if neither are available, and the station being edited.
                If Stn.Name Is Nothing OrElse StationName Is Nothing OrElse IsEditedStation(Stn) Then
                    Continue For
                End If

                ' Ensure correct case and no white space for checking.
                checkName = Stn.Name.Trim.ToUpper

                ' Is the exit toll reader for this turnstile in the same line and lane number as another turnstile?
                If checkName.Length > 7 AndAlso checkName.StartsWith("0188LIN") Then
                    ' For example, "0188LINAB" gives lanSuffix "AB", and it clashes with any
                    ' existing "0188LIN" name that also ends in "AB", whatever the rest of that
                    ' name is.
                    If checkName.Substring(7) = lanSuffix Then
                        ' The station is in the same line and lane number as an existing entry.
                        MessageBox.Show(String.Format("Station '{0}' is already in line '{1}'",
                                                      checkName, _
                                                      lanSuffix),
                                        "Station Entry Error",
                                        MessageBoxButtons.OK,
                                        MessageBoxIcon.Error)
                        Return False
                    End If
                End If
            Next
        Else
            ' Check all stations for duplicates.
            For Each Stn As GalaxyTrackCoreServiceLibrary.StationMaster In _StnList
                Dim checkName As String

                ' Skip this station if neither are available, and the station being edited.
                If Stn.Name Is Nothing OrElse StationName Is Nothing OrElse IsEditedStation(Stn) Then
                    Continue For
                End If

                ' Ensure correct case and no white space for checking.
                checkName = Stn.Name.Trim.ToUpper

                ' Is this equal to a non-turnstile station? Allow turnstiles to be equal.
                If checkName = StationName Then
                    ' The station is in the same line and lane number as an existing entry.
                    MessageBox.Show(String.Format("Station '{0}' is already in line '{1}'",
                                                  checkName, Stn.LineNumber),
                            "Station Entry Error",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Error)
                    Return False
                End If
            Next

            ' Make sure the IP address is unique.
            Dim IPAddress As String = Trim(txtIPAddress.Text)

            ' An empty IP address skips the uniqueness check entirely.
            If IPAddress IsNot Nothing AndAlso IPAddress.Length > 0 Then
                For Each Stn As GalaxyTrackCoreServiceLibrary.StationMaster In _StnList
                    Dim checkName As String
                    Dim StationIP As String

                    ' Skip this station if neither are available.
                    If Stn.IPAddress Is Nothing OrElse Stn.Name Is Nothing OrElse IPAddress Is Nothing OrElse IsEditedStation(Stn) Then
                        Continue For
                    End If

                    ' Ensure correct case and no white space for checking.
                    checkName = Stn.Name.Trim.ToUpper
                    StationIP = Stn.IPAddress.Trim

                    ' Is this equal to a non-turnstile station? Allow turnstiles to be equal.
                    If checkName <> StationName AndAlso StationIP = IPAddress Then
                        MessageBox.Show(String.Format("IP Address: '{0}' is already in-use by station '{1}'",
                                                      IPAddress, checkName),
                            "Confirm",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Question)
                        Return False
                    End If
                Next
            End If
        End If

        Return True
    End Function

    Private Function IsEditedStation(Stn As GalaxyTrackCoreServiceLibrary.StationMaster) As Boolean
        Return _StnConfig IsNot Nothing AndAlso Stn.LineNumber = _StnConfig.LineNumber
    End Function

    Private Sub CreateStationConfig()
        If FormValidator.EvaluateValidity() = True Then
            ' A new instance replaces the reference, so the object passed to the constructor is
            ' not modified. The caller reads the result back through StnConfig.
            _StnConfig = New GalaxyTrackCoreServiceLibrary.StationMaster
            _StnConfig.LineNumber = txtLineNumber.Text
            _StnConfig.Name = Trim(txtName.Text)
            _StnConfig.IPAddress = Trim(txtIPAddress.Text)
        End If
    End Sub


#End Region

End Class
End Namespace
