Imports System.ComponentModel

Partial Public MustInherit Class LimitedReadPropertyBase
    Implements IReadProperty
    Implements ILimitedReadLength

    ''' <summary>
    ''' Buffer the answers are assembled into; derived classes must allocate it before SetData runs.
    ''' </summary>
    Protected Data() As Byte

    ''' <summary>
    ''' set the data of the property
    ''' </summary>
    ''' <param name="DataString">data of the device</param>
    Public MustOverride Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData

    ''' <summary>
    ''' read command of the whole property; InitReadCommands splits it
    ''' </summary>
    Public MustOverride ReadOnly Property ReadCommand As String Implements IReadProperty.ReadCommand

    ''' <summary>
    ''' List of read commands if the desired property is to big and will cause overflow in the device
    ''' </summary>
    <Browsable(False)> Public Property ReadCommands As List(Of String) Implements ILimitedReadLength.ReadCommands
    ''' <summary>
    ''' offset for each read command insde the data buffer
    ''' </summary>
    ''' <remarks>List is used to avoid serialization when saving the recipe</remarks>
    Private _PartOffset As List(Of Integer)
    ''' <summary>
    ''' initialize the read commands list
    ''' </summary>
    ''' <param name="maxReadLength"></param>
    Public Sub InitReadCommands(maxReadLength As Integer) Implements ILimitedReadLength.InitReadCommands
        ' ReadCommand needs at least three ';' fields: field 1 is the start item, field 2 the
        ' count.
        Dim readParts As String() = ReadCommand.Split(";")
        Dim offset As Integer = Integer.Parse(readParts(1)) 'this value can change by generic parameter (eg. ASERR 12) and it is handleted with SetReadCommand
        Dim startItem As Integer = offset
        Dim itemCount As Integer = Integer.Parse(readParts(2))

        ' Example: 250 gives (250 - 10) / 4 = 60 items per command; needs 14 or more to read
        ' anything.
        maxReadLength = Math.Floor((maxReadLength - 10) / 4) 'every item from the list needs 4 characters + space split the max read length / 4
        ReadCommands = New List(Of String)
        _PartOffset = New List(Of Integer)

        ' Example: 150 items from 5 at 60 per command yields 005;060, 065;060, 125;030.
        While (itemCount > 0)
            Dim readItems As Integer = Math.Min(maxReadLength, itemCount)
            ReadCommands.Add("ERD 0;" & startItem.ToString("D3") & ";" & readItems.ToString("D3") & ";")
            ' Offsets are relative to the property start, so Data is filled from index 0.
            _PartOffset.Add(startItem - offset)
            startItem += maxReadLength
            itemCount -= maxReadLength
        End While
    End Sub
    ''' <summary>
    ''' set the data of the property
    ''' </summary>
    ''' <param name="dataString">data of the device</param>
    ''' <param name="partIndex">if the read command needs to split into different parts, partIndex represent the order of this read command in the ReadCommand List</param>
    Public Sub SetData(ByRef dataString As String, partIndex As Integer) Implements ILimitedReadLength.SetData
        Try
            ' RemoveEmptyEntries drops the empty piece after a trailing ';'.
            Dim parts() As String = dataString.Split(";", StringSplitOptions.RemoveEmptyEntries)
            ' partIndex selects where in Data this answer begins.
            Dim offset As Integer = _PartOffset(partIndex)
            For i As Integer = 0 To parts.Length - 1
                ' Values past the end of Data are dropped instead of throwing.
                If Data.Length > i + offset Then
                    ' Byte.Parse throws on text or values over 255; bytes stored before that stay.
                    Data(i + offset) = Byte.Parse(parts(i))
                End If
            Next
        Catch ex As Exception
            ' The error is reported here and not rethrown to the caller.
            Communication.ExceptionHandling(ex.Message, ex.StackTrace)
        End Try
    End Sub
End Class
