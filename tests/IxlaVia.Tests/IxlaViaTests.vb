Imports System.IO

Public Class IxlaViaTests

    ''' <summary>
    ''' The type 04 record has upper address 0000, so it is skipped. One 16-byte data record at
    ''' &amp;H800 follows, and the type 01 record ends parsing.
    ''' </summary>
    Private Const HexFile As String =
        ":020000040000FA" & vbCrLf &
        ":100800000102030405060708090A0B0C0D0E0F1000" & vbCrLf &
        ":00000001FF" & vbCrLf

    ' 16 data bytes at &H800, summed with 0xFF for every byte missing up to &H7FE0.
    Private ReadOnly FlaSequence As String() =
        {"S;", "E", "W1008000102030405060708090A0B0C0D0E0F10", "W047FE058B8FFFF", "R"}

    <Fact>
    Public Sub RddReply_IsParsedIntoProbeAndDeviceData()
        Dim measurement As New DeviceBase.DeviceMeasurement()
        ' Only probe 0's humidity, temperature and unit, and the serial number and description,
        ' are checked from this reply.
        Dim reply = "001;35.00;%rh;0;=;23.00;°C;0;=;Dp;12.20;°C;0;=;19;V1.2-1;123456;HC2ASim;0;"

        measurement.SetData(reply)

        Assert.Equal(35.0F, measurement.Probe(0).Humi)
        Assert.Equal(23.0F, measurement.Probe(0).Temp)
        Assert.Equal("°C", measurement.Probe(0).TempUnit)
        Assert.Equal("123456", measurement.Serialnumber)
        Assert.Equal("HC2ASim", measurement.Description)

        ' A dual-calc block carries the device alarm byte at the end of its five-field tail.
        measurement.SetData("010;35.00;%rh;0;=;23.00;°C;0;=;Dp;12.20;°C;0;=;Tw;16.10;°C;0;+;19;V1.2-1;123456;HC2ASim;2;")
        Assert.Equal(2, measurement.DeviceAlarm)
    End Sub

    <Fact>
    Public Sub HygroClipProperties_SetFromReply_ChangedSettingIsInGetData()
        Dim props As New HygroClip.DeviceProperties()
        ' All 155 fields are "032", so every byte starts as a space before Description is changed.
        props.SetData(String.Concat(Enumerable.Repeat("032;", 155)))
        props.Description = "ROOM 1"

        Dim data = props.GetData()

        Assert.Equal(7, data.Length)
        Assert.Equal(props.WriteCommand.Length, data.Length)
        Assert.StartsWith("0;0130;", data(3))
        ' After the "0;0130;" prefix, fields 22 to 27 carry the codes of "ROOM 1": R, O, O, M,
        ' space and 1.
        Assert.Equal({"082", "079", "079", "077", "032", "049"}, data(3).Split(";"c).Skip(22).Take(6).ToArray())
        Assert.Equal("5;0;0;", data(6))
    End Sub

    <Fact>
    Public Sub AquiredPoints_ReadInParts_FillEachPointFromItsPart()
        ' 60 points (120 bytes); a reply limit of 134 characters leaves room for 31 bytes a part.
        Dim points As New HygroClip.AquiredPoints() With {.Count = 60, .ReadMode = HygroClip.AquiredPoints.eReadMode.AdjValues}
        points.InitReadCommands(134)

        For part = 0 To points.ReadCommands.Count - 1
            ' The test reads field 1 as the part's start address, with point data beginning at
            ' 878, and field 2 as its byte count.
            Dim fields = points.ReadCommands(part).Split(";"c)
            ' Point i holds the value i: its low byte is i, its high byte 0.
            Dim reply = String.Concat(Enumerable.Range(CInt(fields(1)) - 878, CInt(fields(2))).Select(Function(b) If(b Mod 2 = 0, b \ 2, 0).ToString("000") & ";"))
            points.SetData(reply, part)
        Next

        Assert.Equal(Enumerable.Range(0, 60).Select(Function(i) CUShort(i)), points.AdjValues.Take(60))
    End Sub

    <Fact>
    Public Sub HexFile_LoadedIntoFirmwareUpdate_GivesFlaSequence()
        Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".hex")
        IO.File.WriteAllText(file, HexFile)
        Dim update As New DeviceBase.FirmwareUpdate()

        Assert.True(update.LoadFile(file))

        ' The data bytes 1 to 16 sum to 136. The 30672 missing bytes add 30672 * 255. Together
        ' that is 7821496, and modulo 65536 this is 22712, or 58B8, at address 7FE0.
        Assert.Equal(FlaSequence, update.GetData())
        Assert.All(update.WriteCommand, Sub(c) Assert.Equal("FLA", c))
        IO.File.Delete(file)
    End Sub
End Class
