Imports System.ComponentModel

Namespace LowDp
  ''' <summary>
  ''' Acquired data
  ''' </summary>
  <Serializable()>
  <TypeConverter(GetType(ExpandableObjectConverter))>
  <Description("AcquiredData")>
  Public Class HumiAcquiredData
    Implements IReadProperty, IWriteProperty

    ''' <summary>
    ''' Adresse
    ''' </summary>
    ''' <remarks></remarks>
    Private Const ADDRESS As Integer = 270

    ''' <summary>
    ''' Länge
    ''' </summary>
    ''' <remarks></remarks>
    Private Const LENGTH As Integer = 635

    ''' <summary>
    ''' Daten
    ''' </summary>
    ''' <remarks></remarks>
    Private Data() As Byte

    ''' <summary>
    ''' New
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
      ' Data mirrors the device block of 635 bytes at address 270. All properties read and write
      ' this array directly.
      ReDim Data(LENGTH - 1)
    End Sub

    ''' <summary>
    ''' Messwerte (rh%)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property RawValues() As Short()
      Get
        ' 94 Int16 values in Data(35) through Data(222), two bytes each in BitConverter byte
        ' order.
        Dim result(93) As Short
        For i = 0 To 93
          result(i) = BitConverter.ToInt16(Data, 35 + i * 2)
        Next
        Return result
      End Get
      Set(ByVal value As Short())
        ' value must have at least 94 elements, and only the first 94 are stored.
        For i = 0 To 93
          Dim s() As Byte = BitConverter.GetBytes(value(i))
          Data(35 + i * 2) = s(0)
          Data(36 + i * 2) = s(1)
        Next
      End Set
    End Property

    ''' <summary>
    ''' Sollwerte (rh%)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property NominalValues() As UShort()
      Get
        ' Occupies Data(235) through Data(422). Bytes 223..234 belong to no property.
        Dim result(93) As UShort
        For i = 0 To 93
          result(i) = BitConverter.ToUInt16(Data, 235 + i * 2)
        Next
        Return result
      End Get
      Set(ByVal value As UShort())
        For i = 0 To 93
          Dim s() As Byte = BitConverter.GetBytes(value(i))
          Data(235 + i * 2) = s(0)
          Data(236 + i * 2) = s(1)
        Next
      End Set
    End Property

    ''' <summary>
    ''' Messpunkttemperatur in 1/100 °C
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TemperatureValues() As Short()
      Get
        ' Occupies Data(435) through Data(622). A value of 2350 means 23.50 °C.
        Dim result(93) As Short
        For i = 0 To 93
          result(i) = BitConverter.ToInt16(Data, 435 + i * 2)
        Next
        Return result
      End Get
      Set(ByVal value As Short())
        For i = 0 To 93
          Dim s() As Byte = BitConverter.GetBytes(value(i))
          Data(435 + i * 2) = s(0)
          Data(436 + i * 2) = s(1)
        Next
      End Set
    End Property

    ''' <summary>
    ''' Anzahl AP
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AcquiredCount() As Byte
      Get
        ' Bytes 1..34 have no property here but are part of the block that is read.
        Return Data(0)
      End Get
      Set(ByVal value As Byte)
        Data(0) = value
      End Set
    End Property

    ''' <summary>
    ''' Löschen eines Datenpunktes
    ''' </summary>
    ''' <param name="Index">Index</param>
    ''' <remarks></remarks>
    Public Sub DeletePoint(ByVal Index As Integer)
      ' AcquiredCount must be between 1 and 94 and Index below it. i + 1 reaches AcquiredCount - 1
      ' and the arrays end at 93. All three arrays are read before any is written back.
      Dim raw() As Short = RawValues
      Dim nominal() As UShort = NominalValues
      Dim temperature() As Short = TemperatureValues
      ' Entries after Index move down one place, but only the first AcquiredCount entries take
      ' part. With a count of 5 and Index 2, entries 3 and 4 move to 2 and 3, slot 4 keeps its old
      ' value, and the count drops to 4.
      For i As Integer = Index To AcquiredCount - 2
        raw(i) = raw(i + 1)
        nominal(i) = nominal(i + 1)
        temperature(i) = temperature(i + 1)
      Next
      RawValues = raw
      NominalValues = nominal
      TemperatureValues = temperature
      AcquiredCount = AcquiredCount - 1
    End Sub

    ''' <summary>
    ''' Wird zum Lesen der Property verwendet
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ReadCommand() As String Implements IReadProperty.ReadCommand
      Get
        ' Gives "ERD 0;270;635;".
        Return "ERD 0;" & Format(ADDRESS, "000") & ";" & Format(LENGTH, "000") & ";"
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
        ' Floor(601 / 26) = 23, so 23 entries follow the first one, 24 in all. That matches the
        ' count line plus the 23 chunks from GetData.
        Const LAENGE As Integer = 601 'Tatsächliche Anzahl zu schreibender Bytes
        Dim result As New List(Of String)
        result.Add("EWR")
        For step1 As Double = 0 To Math.Floor(LAENGE / 26) - 1
          result.Add("EWR")
        Next
        Return result.ToArray
      End Get
    End Property

    ''' <summary>
    ''' Übernimmt den String in die Property Werte
    ''' </summary>
    ''' <param name="DataString">Der String des Gerätes</param>
    ''' <remarks></remarks>
    Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
      Try
        Dim s() As String = DataString.Split(";")
        ' Every value from the device ends with ';', so a full reply splits into LENGTH + 1 parts,
        ' the last one empty. Any other count leaves Data unchanged without notice.
        If s.Length = LENGTH + 1 Then
          For i As Integer = 0 To s.Length - 2
            ' Val gives 0 for non-numeric text. A value outside 0..255 throws into the handler
            ' below, leaving the bytes before it already replaced.
            Data(i) = Val(s(i))
          Next
        End If
      Catch ex As Exception
        ExceptionHandling(ex.Message, ex.StackTrace)
      End Try
    End Sub

    ''' <summary>
    ''' gibt die Daten als String für ein schreiben zurück
    ''' </summary>
    ''' <returns>Die aufbereiteten Daten</returns>
    ''' <remarks></remarks>
    Public Function GetData() As String() Implements IWriteProperty.GetData
      Dim result As New List(Of String)
      Try
        Dim str As String
        ' The first string writes only the count byte Data(0) to address 270, e.g. "0;0270;012;"
        ' for 12 points.
        str = String.Format("0;{0:0000};{1:000};", ADDRESS, Data(0))
        result.Add(str)
        ' step1 = Floor(601 / 26) - 1 = 22. The loop therefore emits 23 chunks of 26 bytes, 598
        ' bytes covering Data(35) through Data(632).
        Const lenWithoutCounter As Integer = 601
        Dim step1 As Double = Math.Floor(lenWithoutCounter / 26) - 1
        For i As Double = 0 To step1
          ' This is the device address of Data(35 + i * 26). The block starts at 270, so chunk 0
          ' goes to 305 ("0305") and chunk 1 to 331 ("0331").
          str = String.Format("0;{0:0000};", 35 + (270 + i * 26))
          For i2 As Integer = 0 To 25
            ' With 23 full chunks the largest offset reached is 597, so this test never shortens a
            ' chunk.
            If 26 * i + i2 >= lenWithoutCounter Then Exit For
            str = String.Format("{0}{1:000};", str, Data(35 + (26 * i + i2)))
          Next
          result.Add(str)
        Next
        Return result.ToArray
      Catch ex As Exception
        ExceptionHandling(ex.Message, ex.StackTrace)
        Return New String() {}
      End Try
    End Function

  End Class

  ''' <summary>
  ''' Interne Sensordaten
  ''' </summary>
  <Serializable()>
  <TypeConverter(GetType(ExpandableObjectConverter))>
  <Description("Interne Sensordaten")>
  Public Class InternalSensorData
    Implements IReadProperty, IWriteProperty

    ''' <summary>
    ''' Adresse
    ''' </summary>
    ''' <remarks></remarks>
    Protected Const ADDRESS As Integer = 266

    ''' <summary>
    ''' Länge
    ''' </summary>
    ''' <remarks></remarks>
    Protected Const LENGTH As Integer = 27

    ''' <summary>
    ''' Daten
    ''' </summary>
    ''' <remarks></remarks>
    Protected Data() As Byte

    ''' <summary>
    ''' New
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
      ' Layout: TempOffset Single in bytes 0..3, AcquiredCount in byte 4, AcquiredCountBackup in
      ' byte 5, HumiGewichtung in 18..21, PT1000Value in 22..25. Bytes 6..17 and 26 have no
      ' property but are written back.
      ReDim Data(LENGTH - 1)
    End Sub

    ''' <summary>
    ''' Offsett zur TempAdjustierung
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TempOffset As Single
      Get
        Return System.BitConverter.ToSingle(Data, 0)
      End Get
      Set(value As Single)
        Dim s() As Byte = System.BitConverter.GetBytes(value)
        Array.Copy(s, 0, Data, 0, 4)
      End Set
    End Property


    ''' <summary>
    ''' Allgemeiner Messcounter
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AcquiredCount() As Byte
      Get
        Return Data(4)
      End Get
      Set(ByVal value As Byte)
        Data(4) = value
      End Set
    End Property

    ''' <summary>
    ''' Backupcounter
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AcquiredCountBackup() As Byte
      Get
        Return Data(5)
      End Get
      Set(ByVal value As Byte)
        Data(5) = value
      End Set
    End Property

    ''' <summary>
    ''' Gewichtung für Mittelung
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HumiGewichtung As Single
      Get
        Return System.BitConverter.ToSingle(Data, 18)
      End Get
      Set(value As Single)
        Dim s() As Byte = System.BitConverter.GetBytes(value)
        Array.Copy(s, 0, Data, 18, 4)
      End Set
    End Property


    ''' <summary>
    ''' PT1000Value
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PT1000Value As Single
      Get
        Return System.BitConverter.ToSingle(Data, 22)
      End Get
      Set(value As Single)
        Dim s() As Byte = System.BitConverter.GetBytes(value)
        Array.Copy(s, 0, Data, 22, 4)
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
        ' Gives "ERD 0;266;027;".
        Return "ERD 0;" & Format(ADDRESS, "000") & ";" & Format(LENGTH, "000") & ";"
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
        Const LAENGE As Integer = 27 'Tatsächliche Anzahl zu schreibender Bytes
        ' Floor(27 / 26) = 1 makes a two-element array, matching the two strings GetData builds.
        Dim result(Math.Floor(LAENGE / 26)) As String 'Neue Anzahl der Commands berechnen
        For i As Integer = 0 To Math.Floor(LAENGE / 26)
          result(i) = "EWR"
        Next
        Return result
      End Get
    End Property

    ''' <summary>
    ''' Übernimmt den String in die Property Werte
    ''' </summary>
    ''' <param name="DataString">Der String des Gerätes</param>
    ''' <remarks></remarks>
    Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
      Try
        Dim s() As String = DataString.Split(";")
        If s.Length = LENGTH + 1 Then
          For i As Integer = 0 To s.Length - 2
            Data(i) = Val(s(i))
          Next
        End If
      Catch ex As Exception
        ExceptionHandling(ex.Message, ex.StackTrace)
      End Try
    End Sub

    ''' <summary>
    ''' gibt die Daten als String für ein schreiben zurück
    ''' </summary>
    ''' <returns>Die aufbereiteten Daten</returns>
    ''' <remarks></remarks>
    Public Function GetData() As String() Implements IWriteProperty.GetData
      '1 Command hat 26 Werte
      Dim result(Math.Floor(LENGTH / 26)) As String
      Try
        For i As Integer = 0 To Math.Floor(LENGTH / 26)
          ' Chunk 0 is "0;0266;" with Data(0) through Data(25). Chunk 1 is "0;0292;" with only
          ' Data(26).
          result(i) = "0;" & Format(ADDRESS + i * 26, "0000") & ";"
          Dim i2 As Integer
          For i2 = 0 To 25
            If 26 * i + i2 >= LENGTH Then Exit For
            result(i) = result(i) & Format(Data(26 * i + i2), "000") & ";"
          Next
        Next
        Return result
      Catch ex As Exception
        ExceptionHandling(ex.Message, ex.StackTrace)
        Return result
      End Try
    End Function

  End Class


  ''' <summary>
  ''' Temperaturkoeffizienten für PT1000
  ''' </summary>
  <Serializable()>
  <TypeConverter(GetType(ExpandableObjectConverter))>
  <Description("PT1000")>
  Public Class PT1000Quoeff
    Implements IReadProperty, IWriteProperty

    ''' <summary>
    ''' Adresse
    ''' </summary>
    ''' <remarks></remarks>
    Private Const ADDRESS As Integer = 1310

    ''' <summary>
    ''' Länge
    ''' </summary>
    ''' <remarks></remarks>
    Private Const LENGTH As Integer = 12

    ''' <summary>
    ''' Daten
    ''' </summary>
    ''' <remarks></remarks>
    Private Data() As Byte

    ''' <summary>
    ''' New
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
      ' A, B and C are Singles at offsets 0, 4 and 8.
      ReDim Data(LENGTH - 1)
    End Sub

    ''' <summary>
    ''' A
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property A As Single
      Get
        Return System.BitConverter.ToSingle(Data, 0)
      End Get
      Set(value As Single)
        Dim s() As Byte = System.BitConverter.GetBytes(value)
        Array.Copy(s, 0, Data, 0, 4)
      End Set
    End Property

    ''' <summary>
    ''' B
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property B As Single
      Get
        Return System.BitConverter.ToSingle(Data, 4)
      End Get
      Set(value As Single)
        Dim s() As Byte = System.BitConverter.GetBytes(value)
        Array.Copy(s, 0, Data, 4, 4)
      End Set
    End Property

    ''' <summary>
    ''' C
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property C As Single
      Get
        Return System.BitConverter.ToSingle(Data, 8)
      End Get
      Set(value As Single)
        Dim s() As Byte = System.BitConverter.GetBytes(value)
        Array.Copy(s, 0, Data, 8, 4)
      End Set
    End Property

    ''' <summary>
    ''' These are the Callendar–Van Dusen platinum coefficients. Stored as Single, they keep about
    ''' seven significant digits.
    ''' </summary>
    Public Sub SetToDefault()
      A = 0.0039083
      B = -0.000000577500000000000
      C = -0.000000000004183
    End Sub

    ''' <summary>
    ''' Wird zum Lesen der Property verwendet
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ReadCommand() As String Implements IReadProperty.ReadCommand
      Get
        ' Gives "ERD 0;1310;012;".
        Return "ERD 0;" & Format(ADDRESS, "000") & ";" & Format(LENGTH, "000") & ";"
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
        Const LAENGE As Integer = 12 'Tatsächliche Anzahl zu schreibender Bytes
        ' Floor(12 / 26) = 0 gives one entry, for the single 12-byte string.
        Dim result(Math.Floor(LAENGE / 26)) As String 'Neue Anzahl der Commands berechnen
        For i As Integer = 0 To result.Length - 1
          result(i) = "EWR"
        Next
        Return result
      End Get
    End Property

    ''' <summary>
    ''' Übernimmt den String in die Property Werte
    ''' </summary>
    ''' <param name="DataString">Der String des Gerätes</param>
    ''' <remarks></remarks>
    Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
      Try
        Dim s() As String = DataString.Split(";")
        If s.Length = LENGTH + 1 Then
          For i As Integer = 0 To s.Length - 2
            Data(i) = Val(s(i))
          Next
        End If
      Catch ex As Exception
        ExceptionHandling(ex.Message, ex.StackTrace)
      End Try
    End Sub

    ''' <summary>
    ''' gibt die Daten als String für ein schreiben zurück
    ''' </summary>
    ''' <returns>Die aufbereiteten Daten</returns>
    ''' <remarks></remarks>
    Public Function GetData() As String() Implements IWriteProperty.GetData
      '1 Command hat 26 Werte
      Dim result(Math.Floor(LENGTH / 26)) As String
      Try
        For i As Integer = 0 To result.Length - 1
          ' Builds one string, "0;1310;" followed by the 12 bytes of A, B and C.
          result(i) = "0;" & Format(ADDRESS + i * 26, "0000") & ";"
          Dim i2 As Integer
          For i2 = 0 To 25
            If 26 * i + i2 >= LENGTH Then Exit For
            result(i) = result(i) & Format(Data(26 * i + i2), "000") & ";"
          Next
        Next
      Catch ex As Exception
        ExceptionHandling(ex.Message, ex.StackTrace)
      End Try
      Return result
    End Function

  End Class

End Namespace
