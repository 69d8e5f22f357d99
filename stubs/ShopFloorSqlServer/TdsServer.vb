Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

''' <summary>
''' Enough of the TDS protocol (7.4) for System.Data.SqlClient: pre-login without encryption, a
''' LOGIN7 checked against one user name and password, and RPC calls of stored procedures with
''' input, output and return values. Each client connection is served on its own thread.
''' </summary>
Public Class TdsServer
  Private Const PacketPreLogin As Byte = &H12
  Private Const PacketLogin As Byte = &H10
  Private Const PacketRpc As Byte = &H3
  Private Const PacketReply As Byte = &H4
  Private Const TypeIntN As Byte = &H26
  Private Const TypeDateTimeN As Byte = &H6F
  Private Const TypeBitN As Byte = &H68
  Private Const TypeVarChar As Byte = &HA7
  Private Const TypeNVarChar As Byte = &HE7
  Private Const TypeChar As Byte = &HAF
  Private Const TypeNChar As Byte = &HEF
  ''' <summary>Latin1_General_CI_AS, the collation sent for character values.</summary>
  Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

  Private ReadOnly mListener As TcpListener
  Private ReadOnly mUserName As String
  Private ReadOnly mPassword As String
  Private ReadOnly mDatabase As ShopFloorDatabase

  Public Sub New(Port As Integer, UserName As String, Password As String, Database As ShopFloorDatabase)
    ' Listens on loopback only, whereas SQL Server can listen on any address it is configured for.
    mListener = New TcpListener(IPAddress.Loopback, Port)
    mUserName = UserName
    mPassword = Password
    mDatabase = Database
  End Sub

  Public Sub Run()
    mListener.Start()
    Do
      Dim client As TcpClient = mListener.AcceptTcpClient()
      Dim worker As New Thread(Sub() Serve(client)) With {.IsBackground = True}
      worker.Start()
    Loop
  End Sub

  Private Sub Serve(Client As TcpClient)
    Using Client
      Dim stream As NetworkStream = Client.GetStream()
      Try
        Do
          Dim type As Byte
          Dim message As Byte() = ReadMessage(stream, type)
          ' Only pre-login, LOGIN7 and RPC packets are handled; others, such as SQL batches, get
          ' no reply here, where SQL Server would answer them. An RPC is also answered when no
          ' login has succeeded on the connection, which SQL Server does not allow.
          Select Case type
            Case PacketPreLogin
              SendPreLoginReply(stream)
            Case PacketLogin
              If Not Login(stream, message) Then Return
            Case PacketRpc
              Rpc(stream, message)
          End Select
        Loop
      Catch ex As EndOfStreamException
      Catch ex As IOException
      End Try
    End Using
  End Sub

#Region "Packets"
  ''' <summary>Reads packets up to the end of one message.</summary>
  Private Shared Function ReadMessage(Stream As Stream, ByRef Type As Byte) As Byte()
    Dim message As New MemoryStream()
    Dim header(7) As Byte
    Do
      ReadExactly(Stream, header, 8)
      Type = header(0)
      Dim length As Integer = (CInt(header(2)) << 8) Or header(3)
      Dim body(length - 9) As Byte
      ReadExactly(Stream, body, length - 8)
      message.Write(body, 0, body.Length)
      If (header(1) And 1) = 1 Then Return message.ToArray()
    Loop
  End Function

  Private Shared Sub ReadExactly(Stream As Stream, Buffer As Byte(), Count As Integer)
    Dim done As Integer = 0
    While done < Count
      Dim read As Integer = Stream.Read(Buffer, done, Count - done)
      If read = 0 Then Throw New EndOfStreamException()
      done += read
    End While
  End Sub

  Private Shared Sub SendMessage(Stream As Stream, Body As Byte())
    Dim packet As New MemoryStream()
    packet.Write({PacketReply, 1, CByte((Body.Length + 8) >> 8), CByte((Body.Length + 8) And &HFF), 0, 0, 1, 0}, 0, 8)
    packet.Write(Body, 0, Body.Length)
    Dim bytes As Byte() = packet.ToArray()
    Stream.Write(bytes, 0, bytes.Length)
  End Sub
#End Region

#Region "Login"
  Private Shared Sub SendPreLoginReply(Stream As Stream)
    ' Options VERSION (6 bytes), ENCRYPTION (1: not supported), INSTOPT (1), THREADID (0), MARS (1).
    Dim body As Byte() = {
      &H0, &H0, &H1A, &H0, &H6,
      &H1, &H0, &H20, &H0, &H1,
      &H2, &H0, &H21, &H0, &H1,
      &H3, &H0, &H22, &H0, &H0,
      &H4, &H0, &H22, &H0, &H1,
      &HFF,
      &HF, &H0, &H7, &HD0, &H0, &H0,
      &H2,
      &H0,
      &H0}
    SendMessage(Stream, body)
  End Sub

  ''' <summary>Answers a LOGIN7; False (after a login error) when the credentials are wrong.</summary>
  Private Function Login(Stream As Stream, Message As Byte()) As Boolean
    Dim userName As String = LoginString(Message, 40, False)
    Dim password As String = LoginString(Message, 44, True)
    Dim database As String = LoginString(Message, 68, False)
    Dim packetSize As String = BitConverter.ToInt32(Message, 8).ToString()
    Dim reply As New TokenWriter()
    If userName <> mUserName OrElse password <> mPassword Then
      reply.ErrorToken(18456, String.Format("Login failed for user '{0}'.", userName))
      reply.Done(&HFD, 2)
      SendMessage(Stream, reply.ToArray())
      Return False
    End If
    ' The database named in LOGIN7 is echoed back without checking it exists, whereas SQL Server
    ' fails the login for an unknown database.
    reply.EnvChange(1, database)
    reply.CollationChange(Collation)
    ' The requested packet size is echoed back as granted, yet every reply goes out as a single
    ' packet, whereas SQL Server splits replies into packets of the negotiated size.
    reply.EnvChange(4, packetSize)
    reply.LoginAck()
    reply.Done(&HFD, 0)
    SendMessage(Stream, reply.ToArray())
    Return True
  End Function

  ''' <summary>A string of LOGIN7 at the offset/length pair at Position; passwords are unscrambled.</summary>
  Private Shared Function LoginString(Message As Byte(), Position As Integer, IsPassword As Boolean) As String
    Dim offset As Integer = BitConverter.ToUInt16(Message, Position)
    Dim bytes As Byte() = New Byte(BitConverter.ToUInt16(Message, Position + 2) * 2 - 1) {}
    Array.Copy(Message, offset, bytes, 0, bytes.Length)
    If IsPassword Then
      For i As Integer = 0 To bytes.Length - 1
        Dim b As Integer = bytes(i) Xor &HA5
        bytes(i) = CByte(((b And &HF) << 4) Or (b >> 4))
      Next
    End If
    Return Encoding.Unicode.GetString(bytes)
  End Function
#End Region

#Region "RPC"
  Private Class RpcParameter
    Public Name As String
    Public IsOutput As Boolean
    Public Type As Byte
    Public MaxLength As Integer
    Public Value As Object
  End Class

  Private Sub Rpc(Stream As Stream, Message As Byte())
    Dim reader As New BinaryReader(New MemoryStream(Message), Encoding.Unicode)
    reader.ReadBytes(reader.ReadInt32() - 4) ' ALL_HEADERS
    Dim nameLength As Integer = reader.ReadUInt16()
    Dim procedure As String = New String(reader.ReadChars(nameLength))
    reader.ReadUInt16() ' option flags
    Dim parameters As New List(Of RpcParameter)
    While reader.BaseStream.Position < reader.BaseStream.Length
      parameters.Add(ReadParameter(reader))
    End While

    Dim inputs As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    For Each param As RpcParameter In parameters
      inputs(param.Name.TrimStart("@"c)) = param.Value
    Next
    Dim outputs As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Dim reply As New TokenWriter()
    ' The name is matched as given, ignoring case only, so a schema-qualified name such as
    ' dbo.spGetProductLabel is not found, though SQL Server would resolve it.
    Dim returnCode As Integer? = mDatabase.Run(procedure, inputs, outputs)
    If returnCode Is Nothing Then
      reply.ErrorToken(2812, String.Format("Could not find stored procedure '{0}'.", procedure))
      reply.Done(&HFE, 2)
    Else
      reply.ReturnStatus(returnCode.Value)
      For ordinal As Integer = 0 To parameters.Count - 1
        Dim param As RpcParameter = parameters(ordinal)
        If param.IsOutput Then
          Dim value As Object = Nothing
          outputs.TryGetValue(param.Name.TrimStart("@"c), value)
          reply.ReturnValue(ordinal, param.Name, param.Type, param.MaxLength, value)
        End If
      Next
      reply.Done(&HFE, 0)
    End If
    SendMessage(Stream, reply.ToArray())
  End Sub

  Private Shared Function ReadParameter(Reader As BinaryReader) As RpcParameter
    Dim param As New RpcParameter()
    param.Name = New String(Reader.ReadChars(Reader.ReadByte()))
    param.IsOutput = (Reader.ReadByte() And 1) = 1
    param.Type = Reader.ReadByte()
    Select Case param.Type
      Case TypeVarChar, TypeNVarChar, TypeChar, TypeNChar
        param.MaxLength = Reader.ReadUInt16()
        ' The five collation bytes are skipped, and non-Unicode text is always read as code page
        ' 1252, whereas SQL Server decodes it by the collation sent.
        Reader.ReadBytes(5)
        Dim bytes As Byte() = If(param.MaxLength = &HFFFF, ReadPlp(Reader), ReadShortBytes(Reader))
        If bytes IsNot Nothing Then
          param.Value = If(param.Type = TypeNVarChar OrElse param.Type = TypeNChar, Encoding.Unicode.GetString(bytes), Encoding.GetEncoding(1252).GetString(bytes))
        End If
      Case TypeIntN, TypeDateTimeN, TypeBitN
        param.MaxLength = Reader.ReadByte()
        Dim length As Integer = Reader.ReadByte()
        If length > 0 Then
          Dim bytes As Byte() = Reader.ReadBytes(length)
          Select Case param.Type
            Case TypeDateTimeN
              param.Value = New Date(1900, 1, 1).AddDays(BitConverter.ToInt32(bytes, 0)).AddMilliseconds(BitConverter.ToUInt32(bytes, 4) * 10 / 3.0)
            Case TypeBitN
              param.Value = bytes(0) <> 0
            Case Else
              param.Value = If(length = 8, BitConverter.ToInt64(bytes, 0), CLng(BitConverter.ToInt32(bytes, 0)))
          End Select
        End If
      Case Else
        ' Any other parameter type throws, whereas SQL Server accepts all of its own types.
        Throw New NotSupportedException("Parameter type " & param.Type)
    End Select
    Return param
  End Function

  Private Shared Function ReadShortBytes(Reader As BinaryReader) As Byte()
    Dim length As Integer = Reader.ReadUInt16()
    Return If(length = &HFFFF, Nothing, Reader.ReadBytes(length))
  End Function

  ''' <summary>A partially length-prefixed value, as (max) types are sent.</summary>
  Private Shared Function ReadPlp(Reader As BinaryReader) As Byte()
    If Reader.ReadUInt64() = UInt64.MaxValue Then Return Nothing
    Dim bytes As New MemoryStream()
    Do
      Dim chunk As Integer = Reader.ReadInt32()
      If chunk = 0 Then Return bytes.ToArray()
      bytes.Write(Reader.ReadBytes(chunk), 0, chunk)
    Loop
  End Function
#End Region

  ''' <summary>Builds the tokens of one reply message.</summary>
  Private Class TokenWriter
    Private ReadOnly mBytes As New MemoryStream()
    Private ReadOnly mWriter As New BinaryWriter(mBytes, Encoding.Unicode)

    Public Function ToArray() As Byte()
      mWriter.Flush()
      Return mBytes.ToArray()
    End Function

    Private Sub BVarChar(Text As String)
      mWriter.Write(CByte(Text.Length))
      mWriter.Write(Text.ToCharArray())
    End Sub

    Public Sub EnvChange(Type As Byte, Value As String)
      mWriter.Write(CByte(&HE3))
      mWriter.Write(CUShort(1 + 1 + Value.Length * 2 + 1))
      mWriter.Write(Type)
      BVarChar(Value)
      mWriter.Write(CByte(0))
    End Sub

    Public Sub CollationChange(Value As Byte())
      mWriter.Write(CByte(&HE3))
      mWriter.Write(CUShort(1 + 1 + Value.Length + 1))
      mWriter.Write(CByte(7))
      mWriter.Write(CByte(Value.Length))
      mWriter.Write(Value)
      mWriter.Write(CByte(0))
    End Sub

    Public Sub LoginAck()
      Const Name As String = "ShopFloorSqlServer"
      mWriter.Write(CByte(&HAD))
      mWriter.Write(CUShort(1 + 4 + 1 + Name.Length * 2 + 4))
      mWriter.Write(CByte(1))
      mWriter.Write(New Byte() {&H74, &H0, &H0, &H4})
      BVarChar(Name)
      mWriter.Write(New Byte() {15, 0, 7, 208})
    End Sub

    Public Sub ErrorToken(Number As Integer, Text As String)
      mWriter.Write(CByte(&HAA))
      mWriter.Write(CUShort(4 + 1 + 1 + 2 + Text.Length * 2 + 1 + 1 + 4))
      mWriter.Write(Number)
      mWriter.Write(CByte(1))
      mWriter.Write(CByte(14))
      mWriter.Write(CUShort(Text.Length))
      mWriter.Write(Text.ToCharArray())
      mWriter.Write(CByte(0))
      mWriter.Write(CByte(0))
      mWriter.Write(0)
    End Sub

    Public Sub ReturnStatus(Value As Integer)
      mWriter.Write(CByte(&H79))
      mWriter.Write(Value)
    End Sub

    ''' <summary>An output parameter, sent back with the type it came with.</summary>
    Public Sub ReturnValue(Ordinal As Integer, Name As String, Type As Byte, MaxLength As Integer, Value As Object)
      mWriter.Write(CByte(&HAC))
      mWriter.Write(CUShort(Ordinal))
      BVarChar(Name)
      mWriter.Write(CByte(1))
      mWriter.Write(0UI)
      mWriter.Write(CUShort(1))
      mWriter.Write(Type)
      Select Case Type
        Case TypeIntN, TypeDateTimeN, TypeBitN
          mWriter.Write(CByte(4))
          If Value Is Nothing OrElse IsDBNull(Value) Then
            mWriter.Write(CByte(0))
          Else
            mWriter.Write(CByte(4))
            mWriter.Write(CInt(Value))
          End If
        Case Else
          Dim unicode As Boolean = Type = TypeNVarChar OrElse Type = TypeNChar
          mWriter.Write(CUShort(MaxLength))
          mWriter.Write(Collation)
          If Value Is Nothing OrElse IsDBNull(Value) Then
            mWriter.Write(UShort.MaxValue)
          Else
            Dim bytes As Byte() = If(unicode, Encoding.Unicode, Encoding.GetEncoding(1252)).GetBytes(CStr(Value))
            mWriter.Write(CUShort(bytes.Length))
            mWriter.Write(bytes)
          End If
      End Select
    End Sub

    Public Sub Done(Token As Byte, Status As UShort)
      mWriter.Write(Token)
      mWriter.Write(Status)
      mWriter.Write(CUShort(0))
      mWriter.Write(0UL)
    End Sub
  End Class
End Class
