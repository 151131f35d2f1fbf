' Represents a temperature-controlled device's settings, clock, serial and firmware, exchanged as
' ";"-separated text. SetData parses the reply to the single read command "01" by field position
' into the properties. For writing, WriteCommand lists the commands "02" to "10", and GetData
' returns one payload per command at the same index, each built by a GetDataNN method from the
' current properties. DralaRixSetpoint sends only command 02, for callers that change the setpoint
' alone.
Imports System.ComponentModel
Imports System.Globalization

Namespace DralaRix
   Public Class DralaRixInfo : Implements IReadProperty, IWriteProperty
#Region "Subclass"
      Public Enum eTempUnit
         Fahrenheit = 0
         Celcius = 1
      End Enum
#End Region

#Region "Properties"
      <Category("Settings")> Public Property TempUnit As eTempUnit
      <Category("TempControl")> Public Property TempSetpoint As Single
      <Category("TempControl")> Public Property TempControl As Boolean
      <Category("Settings")> Public Property TrendIndicator As Boolean
      <Category("Settings")> Public Property ButtonVolume As Integer
      <Category("Settings")> Public Property ScreenContrast As Integer
      <Category("Settings")> Public Property PadSensivity As Integer
      <Category("Settings")> Public Property DisplayTime As Boolean
      <Category("Device")> Public Property DeviceDateTime As DateTime
      <Category("Device")> Public Property Serial As String
      Public Property FirmwareVersion As String
#End Region

#Region "IReadProperty"
      Public ReadOnly Property ReadCommand As String Implements IReadProperty.ReadCommand
         Get
            Return "01"
         End Get
      End Property

      Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
         Try
            Dim FormatTime As String = "HH:mm:ss"
            Dim FormatDate As String = "dd/MM/yy"

            ' Expected field order: unit, setpoint, control flag, trend flag, volume, contrast,
            ' pad sensitivity, time, date, display-time flag, serial, firmware.
            Dim Data() As String
            Data = DataString.Split(";")

            ' Any unit code other than "C" is read as Fahrenheit.
            TempUnit = IIf(Data(0).Equals("C"), eTempUnit.Celcius, eTempUnit.Fahrenheit)
            TempSetpoint = VbExtensions.Val(Data(1))
            TempControl = Not VbExtensions.Val(Data(2)) = 0
            TrendIndicator = Not VbExtensions.Val(Data(3)) = 0
            ButtonVolume = VbExtensions.Val(Data(4))
            ScreenContrast = VbExtensions.Val(Data(5))
            PadSensivity = VbExtensions.Val(Data(6))
            ' Time and date arrive as separate fields (e.g. "14:05:09" and "31/12/23") and are
            ' combined into one value by adding the time of day to the date.
            Dim vTime As DateTime = DateTime.ParseExact(Data(7), FormatTime, CultureInfo.InvariantCulture)
            Dim vDate As DateTime = DateTime.ParseExact(Data(8), FormatDate, CultureInfo.InvariantCulture)
            DeviceDateTime = vDate.Add(vTime.TimeOfDay)
            DisplayTime = Not VbExtensions.Val(Data(9)) = 0
            ' The serial is zero-padded to ten digits, e.g. 12345 becomes "0000012345".
            Serial = String.Format("{0:0000000000}", VbExtensions.Val(Data(10)))
            ' The firmware field may carry a trailing "}", which is removed before adding the "V"
            ' prefix.
            FirmwareVersion = String.Format("V{0}", Data(11).Replace("}", ""))
         Catch ex As Exception
            ' On a parse error the properties set before the failing field keep their new values
            ' and later ones keep their old values.
            Communication.ExceptionHandling(ex.Message, ex.StackTrace)
         End Try
      End Sub
#End Region

#Region "IWriteProperty"
      Public ReadOnly Property WriteCommand As String() Implements IWriteProperty.WriteCommand
         Get
            ' Order matters: entry n here is sent with payload n from GetData.
            Return {"02", "03", "04", "05", "06", "07", "08", "09", "10"}
         End Get
      End Property

      Public Function GetData() As String() Implements IWriteProperty.GetData
         ' Builds the payloads in the same order as WriteCommand so each command gets its matching
         ' data.
         Return {GetData02(), GetData03(), GetData04(), GetData05(), GetData06(), GetData07(), GetData08(), GetData09(), GetData10()}
      End Function

      Public Function GetData02() As String
         Dim list As New List(Of String)
         list.Add(IIf(TempUnit = eTempUnit.Celcius, "C", "F"))
         ' The setpoint is sent with three integer digits and one decimal, using "." whatever the
         ' culture, e.g. 72.5 becomes "072.5".
         list.Add(TempSetpoint.ToString("000.0", CultureInfo.InvariantCulture))

         Dim Data As String = String.Join(";", list.ToArray)
         Return Data
      End Function

      Public Function GetData03() As String
         Dim list As New List(Of String)
         list.Add(IIf(TempControl, "1", "0"))

         Dim Data As String = String.Join(";", list.ToArray)
         Return Data
      End Function

      Public Function GetData04() As String
         Dim list As New List(Of String)
         list.Add(IIf(TrendIndicator, "1", "0"))

         Dim Data As String = String.Join(";", list.ToArray)
         Return Data
      End Function

      Public Function GetData05() As String
         ' The volume is clamped to 0..3 and the clamped value is stored back in the property, so
         ' calling GetData changes out-of-range settings.
         If ButtonVolume > 3 Then ButtonVolume = 3
         If ButtonVolume < 0 Then ButtonVolume = 0

         Dim list As New List(Of String)
         list.Add(ButtonVolume.ToString("0"))

         Dim Data As String = String.Join(";", list.ToArray)
         Return Data
      End Function

      Public Function GetData06() As String
         ' The contrast is clamped to 1..100, stored back, and sent as three digits, e.g. 150
         ' becomes "100" and 5 becomes "005".
         If ScreenContrast > 100 Then ScreenContrast = 100
         If ScreenContrast < 1 Then ScreenContrast = 1

         Dim list As New List(Of String)
         list.Add(ScreenContrast.ToString("000"))

         Dim Data As String = String.Join(";", list.ToArray)
         Return Data
      End Function

      Public Function GetData07() As String
         ' The pad sensitivity is clamped to 0..5 and stored back before it is formatted.
         If PadSensivity > 5 Then PadSensivity = 5
         If PadSensivity < 0 Then PadSensivity = 0

         Dim list As New List(Of String)
         list.Add(PadSensivity.ToString("0"))

         Dim Data As String = String.Join(";", list.ToArray)
         Return Data
      End Function

      Public Function GetData08() As String
         Dim list As New List(Of String)
         ' The device clock is set from the PC's current time, not from DeviceDateTime.
         list.Add(Date.Now.ToString("HH:mm:ss"))

         Dim Data As String = String.Join(";", list.ToArray)
         Return Data
      End Function

      Public Function GetData09() As String
         Dim list As New List(Of String)
         ' The slashes are quoted so they stay literal "/" in any culture, matching the dd/MM/yy
         ' format that SetData parses.
         list.Add(Date.Now.ToString("dd'/'MM'/'yy"))

         Dim Data As String = String.Join(";", list.ToArray)
         Return Data
      End Function

      Public Function GetData10() As String
         Dim list As New List(Of String)
         list.Add(IIf(DisplayTime, "1", "0"))

         Dim Data As String = String.Join(";", list.ToArray)
         Return Data
      End Function

#End Region

   End Class

   ''' <summary>
   ''' Writes only the unit and setpoint, with the same payload as command 02 in DralaRixInfo.
   ''' </summary>
   Public Class DralaRixSetpoint : Implements IWriteProperty
      Public Property TempUnit As DralaRixInfo.eTempUnit
      Public Property TempSetpoint As Single

#Region "IWriteProperty"
      Public ReadOnly Property WriteCommand As String() Implements IWriteProperty.WriteCommand
         Get
            Dim Command As String = "02"
            Return {Command}
         End Get
      End Property

      ''' <summary>
      ''' Returns a single payload paired with the single command "02", built the same way as
      ''' GetData02.
      ''' </summary>
      Public Function GetData() As String() Implements IWriteProperty.GetData
         Dim list As New List(Of String)
         list.Add(IIf(TempUnit = DralaRixInfo.eTempUnit.Celcius, "C", "F"))
         list.Add(TempSetpoint.ToString("000.0", CultureInfo.InvariantCulture))

         Dim Data As String = String.Join(";", list.ToArray)
         Return {Data}
      End Function
#End Region

   End Class
End Namespace
