' Maps two device memory blocks to typed properties and back, exchanging them as
' semicolon-separated decimal byte strings. AcquiredDataUser holds up to 31 acquired points of 16
' bytes each. It decodes them into AcquiredPoint objects after a read and encodes them again when
' a write is prepared. DeviceFDAInfo exposes firmware and adjustment dates and order numbers
' directly over its byte array. In each class, ReadCommand names the start address and byte count,
' SetData fills the byte array from the answer, and GetData splits the array into 32-byte chunks,
' one per WriteCommand entry, so the two arrays pair up index by index.
Imports System.ComponentModel

Namespace PF5
  ''' <summary>
  ''' AcquiredPoints is the editable view of the block. Data is refreshed from it only inside
  ''' GetData, so edits to the points reach the byte image only when a write is prepared.
  ''' </summary>
  Public Class AcquiredDataUser
    Implements IReadProperty, IWriteProperty

    ''' <summary>
    ''' Adresse
    ''' </summary>
    ''' <remarks></remarks>
    Private Const Address As Integer = &H4C00 '19456

    ''' <summary>
    ''' Datenarray
    ''' </summary>
    ''' <remarks></remarks>
    Private Data(512) As Byte


    ''' <summary>
    ''' Liste der erfassten Normalpunkte
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AcquiredPoints() As AcquiredPoint()

    ''' <summary>
    ''' Wird zum Lesen der Property verwendet
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ReadCommand() As String Implements IReadProperty.ReadCommand
      Get
        ' Data(512) has 513 elements, so this yields "ERD 0;19456;513;".
        Return String.Format("ERD 0;{0:00000};{1:000};", Address, Data.Length)
      End Get
    End Property

    Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
      Try
        ' The answer ends in ";", so the last split element is empty and the loop bound below
        ' skips it.
        Dim s() As String = DataString.Split(";") ' Die Einzelwerte

        ' There is no length check. Fewer values leave the rest of Data as it was; a 514th value
        ' raises an exception, caught below, after the first 513 are stored. Byte.Parse also
        ' throws on text or on numbers above 255.
        For i As Integer = 0 To s.Length - 2
          Data(i) = Byte.Parse(s(i))
        Next

        ' The first two bytes hold the point count, read in the machine byte order as BitConverter
        ' does.
        Dim id As UShort = BitConverter.ToUInt16(Data, 0)
        ' A count of 0xFFFF, as in erased memory, is treated as an empty list.
        If id = &HFFFF Then
          id = 0
        End If
        ' 31 points of 16 bytes after the 2-byte count end at byte 497, well inside the 513-byte
        ' array.
        If id > 31 Then
          id = 31
        End If
        ' With id = 0 this becomes ReDim(-1), which gives an empty array rather than Nothing.
        ReDim AcquiredPoints(id - 1)
        For i As Integer = 0 To id - 1
          Dim temp(15) As Byte
          ' Point i starts at byte 2 + i*16, so point 3 occupies bytes 50 to 65.
          Array.Copy(Data, i * 16 + 2, temp, 0, 16)
          AcquiredPoints(i) = New AcquiredPoint(temp)
        Next

      Catch ex As Exception
        ExceptionHandling(ex.Message, ex.StackTrace)
      End Try
    End Sub

    ''' <summary>
    ''' Wird zum Schreiben der Property verwendet
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public ReadOnly Property WriteCommand() As String() Implements IWriteProperty.WriteCommand
      Get
        ' Ceiling(513 / 32) = 17 commands, matching the 17 chunks that GetData builds.
        Dim count As Integer = Math.Ceiling(Data.Length / 32)
        Dim result(count - 1) As String
        For i As Integer = 0 To count - 1
          result(i) = "EWR"
        Next
        Return result
      End Get
    End Property

    Public Function GetData() As String() Implements IWriteProperty.GetData
      ' Points past the 31st are dropped. Slots beyond the written count keep whatever bytes
      ' SetData last loaded.
      Dim id As UInt16 = Convert.ToUInt16(AcquiredPoints.Length)
      If id > 31 Then
        id = 31
      End If
      ' Puts the 2-byte count into bytes 0 and 1, the layout that SetData reads back.
      Array.Copy(BitConverter.GetBytes(id), Data, 2)
      For i As Integer = 0 To id - 1
        Dim temp() As Byte = AcquiredPoints(i).GetBytes
        Array.Copy(temp, 0, Data, i * 16 + 2, 16)
      Next

      Dim count As Integer = Math.Ceiling(Data.Length / 32)
      Dim result(count - 1) As String
      For step1 As Integer = 0 To count - 1
        ' Each chunk starts with its own target address, so chunk 1 goes to 19456 + 32 = 19488.
        Dim actResult = String.Format("0;{0:00000};", ((Address) + (step1 * 32)))
        For step2 As Integer = 0 To 31
          Dim index As Integer = step1 * 32 + step2
          ' Only the last chunk is short: chunk 16 starts at index 512 and carries that single
          ' byte.
          If index >= Data.Length Then Exit For
          actResult = String.Format("{0}{1:000};", actResult, Data(index))
        Next
        result(step1) = actResult
      Next

      Return result
    End Function

  End Class

  ''' <summary>
  ''' A 16-byte record of four Singles: RawValue, MeasuredValue, ReferenceValue and
  ''' MeasuredAmbiPressure, at offsets 0, 4, 8 and 12.
  ''' </summary>
  <TypeConverter(GetType(ExpandableObjectConverter))>
  Public Class AcquiredPoint

    Public Property RawValue() As Single
    Public Property MeasuredValue() As Single
    Public Property ReferenceValue() As Single
    Public Property MeasuredAmbiPressure() As Single

    Public Sub New()

    End Sub

    ''' <summary>
    ''' data needs at least 16 bytes. SetData always passes one 16-byte slice.
    ''' </summary>
    Public Sub New(ByVal data() As Byte)
      RawValue = BitConverter.ToSingle(data, 0)
      MeasuredValue = BitConverter.ToSingle(data, 4)
      ReferenceValue = BitConverter.ToSingle(data, 8)
      MeasuredAmbiPressure = BitConverter.ToSingle(data, 12)
    End Sub

    ''' <summary>
    ''' Writes the fields in the same order the byte constructor reads them, so a point survives a
    ''' round trip through Data unchanged. The result is always 16 bytes.
    ''' </summary>
    Public Function GetBytes() As Byte()
      Using ms As New System.IO.MemoryStream
        ms.Write(BitConverter.GetBytes(RawValue), 0, 4)
        ms.Write(BitConverter.GetBytes(MeasuredValue), 0, 4)
        ms.Write(BitConverter.GetBytes(ReferenceValue), 0, 4)
        ms.Write(BitConverter.GetBytes(MeasuredAmbiPressure), 0, 4)
        Return ms.ToArray
      End Using
    End Function

    ''' <summary>
    ''' Puts the reference value first, which differs from the byte layout order.
    ''' </summary>
    Public Overrides Function ToString() As String
      Return String.Format("Ref: {0} / Measured: {1} / Raw: {2} / Press: {3}", ReferenceValue, MeasuredValue, RawValue, MeasuredAmbiPressure)
    End Function

  End Class

  ''' <summary>
  ''' Daten der Firmwareversion und der Werksadjustierung
  ''' </summary>
  ''' <remarks></remarks>
  <Serializable()>
  Public Class DeviceFDAInfo
    Implements IReadProperty, IWriteProperty

    ''' <summary>
    ''' Adresse
    ''' </summary>
    ''' <remarks></remarks>
    Private Const Address As Integer = &H200 '512

    ''' <summary>
    ''' Datenarray
    ''' </summary>
    ''' <remarks></remarks>
    Private Data(255) As Byte

    ''' <summary>
    ''' offset innerhalk des datenarrays
    ''' </summary>
    ''' <remarks></remarks>
    Private Enum eAdr
      ''' <summary>
      ''' Each pair is a 4-byte date followed by a 4-byte order number. Only bytes 0 to 39 of the
      ''' 256-byte array are mapped.
      ''' </summary>
      FDA_UpdateDate = 0 : FDA_UpdateID = 4
      FDA_OriginalPressDate = 8 : FDA_OriginalPressID = 12
      FDA_UserPressDate = 16 : FDA_UserPressID = 20
      FDA_OriginalPT100Date = 24 : FDA_OriginalPT100ID = 28
      FDA_UserPT100Date = 32 : FDA_UserPT100ID = 36
    End Enum

    ''' <summary>
    ''' Datum der letzten/aktuellen Firmwareversion
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Firmware")>
    Public Property UpdateDate() As Date
      Get
        ' Dates are stored as a count of 5-second steps since 2000-01-01, so 12 steps give
        ' 2000-01-01 00:01:00. UInt32 times an Integer widens to Long, so dr * 5 cannot overflow.
        Dim dr As UInt32 = BitConverter.ToUInt32(Data, eAdr.FDA_UpdateDate)
        ' An all-0xFF field reads as the base date itself.
        If dr = UInt32.MaxValue Then dr = 0
        Return New Date(2000, 1, 1).AddSeconds(dr * 5)
      End Get
      Set(ByVal value As Date)
        ' The seconds are divided by 5 and rounded by Convert.ToUInt32, so 7 seconds past the base
        ' become 1 step and read back as 00:00:05. Dates three or more seconds before the base
        ' give a negative step count and raise OverflowException.
        Dim dr As UInt32 = Convert.ToUInt32(DateDiff(DateInterval.Second, New Date(2000, 1, 1), value) / 5)
        Dim b() As Byte = BitConverter.GetBytes(dr)
        Array.Copy(b, 0, Data, eAdr.FDA_UpdateDate, 4)
      End Set
    End Property

    ''' <summary>
    ''' Auftragsnummer der letzten/aktuellen Firmwareversion
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Firmware")>
    Public Property UpdateID() As Integer
      Get
        ' Order numbers are plain signed integers with no empty-value check, so an erased field of
        ' 0xFF bytes reads as -1.
        Dim dr As Int32 = BitConverter.ToInt32(Data, eAdr.FDA_UpdateID)
        Return dr
      End Get
      Set(ByVal value As Integer)
        Dim b() As Byte = BitConverter.GetBytes(value)
        Array.Copy(b, 0, Data, eAdr.FDA_UpdateID, 4)
      End Set
    End Property

    ''' <summary>
    ''' Zeitpunkt der letzten Werksadjustierung des Druckes
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Original")>
    Public Property OriginalPressureAdjustDate() As Date
      Get
        Dim dr As UInt32 = BitConverter.ToUInt32(Data, eAdr.FDA_OriginalPressDate)
        If dr = UInt32.MaxValue Then dr = 0
        Return New Date(2000, 1, 1).AddSeconds(dr * 5)
      End Get
      Set(ByVal value As Date)
        Dim dr As UInt32 = Convert.ToUInt32(DateDiff(DateInterval.Second, New Date(2000, 1, 1), value) / 5)
        Dim b() As Byte = BitConverter.GetBytes(dr)
        Array.Copy(b, 0, Data, eAdr.FDA_OriginalPressDate, 4)
      End Set
    End Property

    ''' <summary>
    ''' Auftragsnummer der letzten Werksadjustierung des Druckes
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Original")>
    Public Property OriginalPressureAdjustID() As Integer
      Get
        Dim dr As Int32 = BitConverter.ToInt32(Data, eAdr.FDA_OriginalPressID)
        Return dr
      End Get
      Set(ByVal value As Integer)
        Dim b() As Byte = BitConverter.GetBytes(value)
        Array.Copy(b, 0, Data, eAdr.FDA_OriginalPressID, 4)
      End Set
    End Property

    ''' <summary>
    ''' Zeitpunkt der letzten Nutzeradjustierung des Druckes
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("User")>
    Public Property PressureAdjustDate() As Date
      Get
        Dim dr As UInt32 = BitConverter.ToUInt32(Data, eAdr.FDA_UserPressDate)
        If dr = UInt32.MaxValue Then dr = 0
        Return New Date(2000, 1, 1).AddSeconds(dr * 5)
      End Get
      Set(ByVal value As Date)
        Dim dr As UInt32 = Convert.ToUInt32(DateDiff(DateInterval.Second, New Date(2000, 1, 1), value) / 5)
        Dim b() As Byte = BitConverter.GetBytes(dr)
        Array.Copy(b, 0, Data, eAdr.FDA_UserPressDate, 4)
      End Set
    End Property

    ''' <summary>
    ''' Auftragsnummer der letzten/aktuellen Nutzeradjustierung des Druckes
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("User")>
    Public Property PressureAdjustID() As Integer
      Get
        Dim dr As Int32 = BitConverter.ToInt32(Data, eAdr.FDA_UserPressID)
        Return dr
      End Get
      Set(ByVal value As Integer)
        Dim b() As Byte = BitConverter.GetBytes(value)
        Array.Copy(b, 0, Data, eAdr.FDA_UserPressID, 4)
      End Set
    End Property

    ''' <summary>
    ''' Zeitpunkt der letzten Werksadjustierung von PT100
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Original")>
    Public Property OriginalPT100AdjustDate() As Date
      Get
        Dim dr As UInt32 = BitConverter.ToUInt32(Data, eAdr.FDA_OriginalPT100Date)
        If dr = UInt32.MaxValue Then dr = 0
        Return New Date(2000, 1, 1).AddSeconds(dr * 5)
      End Get
      Set(ByVal value As Date)
        Dim dr As UInt32 = Convert.ToUInt32(DateDiff(DateInterval.Second, New Date(2000, 1, 1), value) / 5)
        Dim b() As Byte = BitConverter.GetBytes(dr)
        Array.Copy(b, 0, Data, eAdr.FDA_OriginalPT100Date, 4)
      End Set
    End Property

    ''' <summary>
    ''' Auftragsnummer der letzten Werksadjustierung von PT100
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Original")>
    Public Property OriginalPT100AdjustID() As Integer
      Get
        Dim dr As Int32 = BitConverter.ToInt32(Data, eAdr.FDA_OriginalPT100ID)
        Return dr
      End Get
      Set(ByVal value As Integer)
        Dim b() As Byte = BitConverter.GetBytes(value)
        Array.Copy(b, 0, Data, eAdr.FDA_OriginalPT100ID, 4)
      End Set
    End Property

    ''' <summary>
    ''' Zeitpunkt der letzten Nutzeradjustierung von PT100
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("User")>
    Public Property PT100AdjustDate() As Date
      Get
        Dim dr As UInt32 = BitConverter.ToUInt32(Data, eAdr.FDA_UserPT100Date)
        If dr = UInt32.MaxValue Then dr = 0
        Return New Date(2000, 1, 1).AddSeconds(dr * 5)
      End Get
      Set(ByVal value As Date)
        Dim dr As UInt32 = Convert.ToUInt32(DateDiff(DateInterval.Second, New Date(2000, 1, 1), value) / 5)
        Dim b() As Byte = BitConverter.GetBytes(dr)
        Array.Copy(b, 0, Data, eAdr.FDA_UserPT100Date, 4)
      End Set
    End Property

    ''' <summary>
    ''' Auftragsnummer der letzten/aktuellen Nutzeradjustierung von PT100
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("User")>
    Public Property PT100AdjustID() As Integer
      Get
        Dim dr As Int32 = BitConverter.ToInt32(Data, eAdr.FDA_UserPT100ID)
        Return dr
      End Get
      Set(ByVal value As Integer)
        Dim b() As Byte = BitConverter.GetBytes(value)
        Array.Copy(b, 0, Data, eAdr.FDA_UserPT100ID, 4)
      End Set
    End Property

    ''' <summary>
    ''' Wird zum Lesen der Property verwendet
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ReadCommand() As String Implements IReadProperty.ReadCommand
      Get
        ' Gives "ERD 0;00512;256;" for the 256-byte array.
        Return String.Format("ERD 0;{0:00000};{1:000};", Address, Data.Length)
      End Get
    End Property

    ''' <summary>
    ''' Wird zum Schreiben der Property verwendet
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public ReadOnly Property WriteCommand() As String() Implements IWriteProperty.WriteCommand
      Get
        ' Ceiling(256 / 32) = 8 commands, one per chunk from GetData.
        Dim count As Integer = Math.Ceiling(Data.Length / 32)
        Dim result(count - 1) As String
        For i As Integer = 0 To count - 1
          result(i) = "EWR"
        Next
        Return result
      End Get
    End Property

    Public Function GetData() As String() Implements IWriteProperty.GetData
      ' 256 divides evenly, so all 8 chunks carry 32 values, at addresses 512, 544 and so on up to
      ' 736.
      Dim count As Integer = Math.Ceiling(Data.Length / 32)
      Dim result(count - 1) As String
      For step1 As Integer = 0 To count - 1
        Dim actResult = String.Format("0;{0:00000};", ((Address) + (step1 * 32)))
        For step2 As Integer = 0 To 31
          Dim index As Integer = step1 * 32 + step2
          If index >= Data.Length Then Exit For
          actResult = String.Format("{0}{1:000};", actResult, Data(index))
        Next
        result(step1) = actResult
      Next

      Return result
    End Function

    ''' <summary>
    ''' There is no decoding step here, because every property reads Data directly. The trailing
    ''' empty element is skipped, and a short answer leaves the later bytes unchanged.
    ''' </summary>
    Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
      Try
        Dim s() As String = DataString.Split(";") ' Die Einzelwerte
        For i As Integer = 0 To s.Length - 2
          Data(i) = Byte.Parse(s(i))
        Next
      Catch ex As Exception
        ExceptionHandling(ex.Message, ex.StackTrace)
      End Try
    End Sub

    ''' <summary>
    ''' Data starts as all zeros, so dates read as 2000-01-01 and order numbers as 0 until SetData
    ''' runs.
    ''' </summary>
    Public Sub New()
    End Sub

  End Class

End Namespace
