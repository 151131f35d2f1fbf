namespace AltaTix.Interfaces.Enums
{
    public enum AdjustCommand
    {
        ReadAdjustInfo = 0x20,                  // Abfrage, ob Justage möglich ist, und welche Anforderungen dafür gelten
        Acquire = 0x21,                         // Rohwerte (raw) zur Justage speichern
        AcquireAdjust = 0x22,                   // Datenpunkt hinzufügen und sofort justieren
        Adjust = 0x23,                          // Justage anwenden
        DeleteAcquired = 0x24,                  // letzten Datenpunkt für Justage löschen
        ResetAdjust = 0x25,                     // Justage auf Werkeinstellung zurücksetzen
        DeleteAllAcquired = 0x64,                // alle Datenpunkte für Justage löschen
    };
}
