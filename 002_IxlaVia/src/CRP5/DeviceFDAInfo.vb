' Maps the device's FDA record, a 256-byte block at device address 0x200, onto typed properties
' for firmware updates and for original and field pressure adjustments. Each property reads or
' writes a 4-byte slot in the shared Data buffer with BitConverter, so the buffer is the only
' state. SetData fills the buffer from the reply to ReadCommand. GetData and WriteCommand split
' the buffer into matching 32-byte write chunks.
Imports System.ComponentModel

Namespace CRP5
   <Serializable()> Public Class DeviceFDAInfo : Implements IReadProperty, IWriteProperty
#Region "Fields"
      ''' <summary>
      ''' Base device address of the record; write chunk addresses are offsets from it.
      ''' </summary>
      Private Const Address As Integer = &H200
      ''' <summary>
      ''' Sized to 256 bytes in New; that length drives both the read length and the number of write
      ''' chunks.
      ''' </summary>
      Private Data() As Byte

      ''' <summary>
      ''' Byte offsets of the 4-byte slots within Data; bytes after offset 23 are carried through
      ''' reads and writes but not exposed.
      ''' </summary>
      Private Enum eAdr
         FDA_UpdateDate = 0 ' DATE BEGIN OF OPERATION SOFTWARE VERSION   D* 4 
         FDA_UpdateID = 4 ' SOFTWARE VERSION NUMBER                     I*4 
         FDA_OriginalPressDate = 8 ' LAST ORIG. PRESSURE ADJUST DATE      D* 4 
         FDA_OriginalPressID = 12 ' LAST ORIG. PRESSURE ADJUST CODE      I*4 
         FDA_UserPressDate = 16 ' LAST FIELD PRESSURE ADJUST DATE        D* 4 
         FDA_UserPressID = 20 ' LAST FIELD PRESSURE ADJUST CODE        I*4 
      End Enum

#End Region

#Region "Fine che si usa"

#Region "Firmware"
      <Category("Firmware")> Public Property UpdateDate As DateTime
         Get
            ' The date is stored as a count of 5-second ticks since 2000-01-01, e.g. raw 720 gives
            ' 3600 s, so 2000-01-01 01:00:00.
            Dim val As UInteger = BitConverter.ToUInt32(Data, 0)
            ' An all-ones slot is treated as unset and shows as the 2000-01-01 epoch rather than a
            ' far-future date.
            If val = &HFFFFFFFFUI Then val = 0
            Return New DateTime(2000, 1, 1).AddSeconds(val * 5)
         End Get
         Set(value As DateTime)
            ' The reverse of the getter: elapsed seconds are divided by 5 and converted to
            ' UInteger, so dates only keep 5-second resolution.
            Dim val As UInteger = VbExtensions.DateDiff(VbExtensions.DateInterval.Second, New DateTime(2000, 1, 1), value) / 5
            Dim bytes() As Byte = BitConverter.GetBytes(val)
            Array.Copy(bytes, 0, Data, 0, 4)
         End Set
      End Property

      <Category("Firmware")> Public Property UpdateID As Integer
         Get
            Return BitConverter.ToInt32(Data, 4)
         End Get
         Set(value As Integer)
            Dim bytes() As Byte = BitConverter.GetBytes(value)
            Array.Copy(bytes, 0, Data, 4, 4)
         End Set
      End Property
#End Region

#Region "Pressure Adjust Original"
      <Category("Original")> Public Property OriginalPressureAdjustDate As DateTime
         Get
            Dim val As UInteger = BitConverter.ToUInt32(Data, eAdr.FDA_OriginalPressDate)
            If val = &HFFFFFFFFUI Then val = 0
            Return New DateTime(2000, 1, 1).AddSeconds(val * 5)
         End Get
         Set(value As DateTime)
            Dim val As UInteger = VbExtensions.DateDiff(VbExtensions.DateInterval.Second, New DateTime(2000, 1, 1), value) / 5
            Dim bytes() As Byte = BitConverter.GetBytes(val)
            Array.Copy(bytes, 0, Data, eAdr.FDA_OriginalPressDate, 4)
         End Set
      End Property

      <Category("Original")> Public Property OriginalPressureAdjustID As Integer
         Get
            Return BitConverter.ToInt32(Data, eAdr.FDA_OriginalPressID)
         End Get
         Set(value As Integer)
            Dim bytes() As Byte = BitConverter.GetBytes(value)
            Array.Copy(bytes, 0, Data, eAdr.FDA_OriginalPressID, 4)
         End Set
      End Property
#End Region

#Region "Pressure"
      <Category("User")> Public Property PressureAdjustDate As DateTime
         Get
            Dim val As UInteger = BitConverter.ToUInt32(Data, eAdr.FDA_UserPressDate)
            If val = &HFFFFFFFFUI Then val = 0
            Return New DateTime(2000, 1, 1).AddSeconds(val * 5)
         End Get
         Set(value As DateTime)
            Dim val As UInteger = VbExtensions.DateDiff(VbExtensions.DateInterval.Second, New DateTime(2000, 1, 1), value) / 5
            Dim bytes() As Byte = BitConverter.GetBytes(val)
            Array.Copy(bytes, 0, Data, eAdr.FDA_UserPressDate, 4)
         End Set
      End Property

      <Category("User")> Public Property PressureAdjustID As Integer
         Get
            Return BitConverter.ToInt32(Data, eAdr.FDA_UserPressID)
         End Get
         Set(value As Integer)
            Dim bytes() As Byte = BitConverter.GetBytes(value)
            Array.Copy(bytes, 0, Data, eAdr.FDA_UserPressID, 4)
         End Set
      End Property
#End Region

#End Region

#Region "IReadProperty"
      ''' <summary>
      ''' Asks for Data.Length bytes from Address; with the default buffer this gives "ERD
      ''' 0;00512;256;".
      ''' </summary>
      Public ReadOnly Property ReadCommand As String Implements IReadProperty.ReadCommand
         Get
            Return String.Format("ERD 0;{0:00000};{1:000};", Address, Data.Length)
         End Get
      End Property

      Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
         Try
            ' The reply is a list of decimal byte values, each followed by ";", so the last split
            ' element is the empty text after the final separator and is skipped.
            Dim str() As String = DataString.Split(";")

            Dim i As Integer
            For i = 0 To str.Length - 2
               ' Bytes are written from index 0 in reply order; a reply shorter than the buffer
               ' leaves the remaining bytes as they were.
               Data(i) = Byte.Parse(str(i))
            Next
         Catch ex As Exception
            ' Parse or index errors are handed to the shared handler instead of being thrown;
            ' bytes stored before the error stay changed.
            Communication.ExceptionHandling(ex.Message, ex.StackTrace)
         End Try
      End Sub
#End Region

#Region "IWriteProperty"
      <Browsable(False)> Public ReadOnly Property WriteCommand As String() Implements IWriteProperty.WriteCommand
         Get
            ' One "EWR" command per 32-byte chunk, in the same order as the payloads from GetData:
            ' 256 bytes give 8 commands.
            Dim nStep As Integer = Math.Ceiling(Data.Length / 32)
            Dim retVal(nStep - 1) As String
            Dim i As Integer
            For i = 0 To nStep - 1
               retVal(i) = "EWR"
            Next
            Return retVal
         End Get
      End Property

      Public Function GetData() As String() Implements IWriteProperty.GetData
         Dim nStep As Integer = Math.Ceiling(Data.Length / 32)
         Dim retVal(nStep - 1) As String
         Dim i As Integer
         For i = 0 To nStep - 1
            ' Each chunk starts with its own device address, e.g. chunk 1 is at 512 + 32 = 544,
            ' giving "0;00544;".
            Dim rstr As String = String.Format("0;{0:00000};", Address + i * 32)
            Dim k As Integer
            For k = 0 To 31
               Dim idx As Integer = i * 32 + k
               ' Stops the last chunk early when the buffer length is not a multiple of 32.
               If idx >= Data.Length Then Exit For

               ' Each byte is written as three decimal digits followed by ";", e.g. 7 becomes
               ' "007;".
               rstr = String.Format("{0}{1:000};", rstr, Data(idx))
            Next
            retVal(i) = rstr
         Next
         Return retVal
      End Function
#End Region

      Public Sub New()
         ReDim Data(255)
      End Sub
   End Class
End Namespace
