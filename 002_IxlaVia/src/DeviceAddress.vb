Imports System.ComponentModel

''' <summary>
''' Klasse, die verwendet wird, um an das Gerät die Adresse desselben zu übermitteln
''' </summary>
<TypeConverter(GetType(ExpandableObjectConverter)), Description("Address")>
Public Class DeviceAddress
    Implements IWriteProperty

#Region "Constructor"
    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    Public Sub New()
    End Sub
#End Region
#Region "Inteface"

    ''' <summary>
    ''' Adresse des Geräts
    ''' Der Wert kann entweder direkt von der Maschine ausgelesen werden oder von der Maschine gesetzt werden
    ''' Um die Adresse von der Maschine auszulesen, muss die Adresse mit 0 geladen werden
    ''' Um die Adresse in die Maschine zu schreiben, muss der gewünschte Wert angegeben sein
    ''' Bei Maschinen nach dem EtherCat Standard muss die Adresse beim Einlesen auf 0 gesetzt werden
    ''' </summary>
    Public Property Address As Integer

    ''' <summary>
    ''' Seriennummer der Maschine
    ''' Der Wert kann nur ausgelesen, nicht, wie die Adresse in dieser Klasse jedoch verändert werden
    ''' Der Wert kann von der Maschine nur ausgelesen werden und ist bei jeder verbindung anzugeben um die Maschine wieder zu finden
    ''' Der Wert wird mit 10 Stellen dargestellt. Sollten es weniger Stellen sein, wird der Wert mit 0 aufgefüllt
    ''' </summary>
    Public Property Serial As Integer

    ''' <summary>
    ''' Kommandos um die Adresse zu setzen
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property WriteCommand() As String() Implements IWriteProperty.WriteCommand
        Get
            ' This is the only command sent, and GetData supplies its payload.
            Return {"REN"}
        End Get
    End Property

    ''' <summary>
    ''' Erzeugt die Daten zum Setzen der Adresse
    ''' </summary>
    Public Function GetData() As String() Implements IWriteProperty.GetData
        ' An Integer has at most ten digits, so the serial is never cut. For example, 12345
        ' becomes "0000012345".
        Dim S As String = Serial.ToString.PadLeft(10, "0"c)
        ' Address is limited to 0..99 and the limited value is written back, so the caller sees it
        ' after this call. For example, 150 gives "0000012345;99;".
        If Address < 0 Then Address = 0
        If Address > 99 Then Address = 99
        Return {String.Format("{0};{1};", S, Address)}
    End Function

#End Region

End Class
