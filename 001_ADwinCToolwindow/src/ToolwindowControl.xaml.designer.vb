Option Strict On
Option Explicit On


Partial Public Class ToolwindowControl
    
    '''<summary>
    '''MyToolWindow Name-Feld
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Felddeklaration von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Friend WithEvents MyToolWindow As Global.ADwinC_Toolwindow.ToolwindowControl
    
    '''<summary>
    '''BEinstellungen Name-Feld
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Felddeklaration von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Friend WithEvents BEinstellungen As Global.System.Windows.Controls.Button
    
    '''<summary>
    '''ImageGear Name-Feld
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Felddeklaration von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Friend WithEvents ImageGear As Global.System.Windows.Controls.Image
    
    '''<summary>
    '''BProcessSettings Name-Feld
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Felddeklaration von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Friend WithEvents BProcessSettings As Global.System.Windows.Controls.Button
    
    '''<summary>
    '''ImageProcessSettings Name-Feld
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Felddeklaration von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Friend WithEvents ImageProcessSettings As Global.System.Windows.Controls.Image
    
    '''<summary>
    '''BBooten Name-Feld
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Felddeklaration von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Friend WithEvents BBooten As Global.System.Windows.Controls.Button
    
    '''<summary>
    '''TBBooten Name-Feld
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Felddeklaration von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Friend WithEvents TBBooten As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''BTimer Name-Feld
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Felddeklaration von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Friend WithEvents BTimer As Global.System.Windows.Controls.Primitives.ToggleButton
    
    '''<summary>
    '''ITimer Name-Feld
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Felddeklaration von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Friend WithEvents ITimer As Global.System.Windows.Controls.Image
    
    '''<summary>
    '''IPrintMode Name-Feld
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Felddeklaration von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Friend WithEvents IPrintMode As Global.System.Windows.Controls.Image
    
    '''<summary>
    '''IDebug Name-Feld
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Felddeklaration von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Friend WithEvents IDebug As Global.System.Windows.Controls.Image
    
    '''<summary>
    '''ITiming Name-Feld
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Felddeklaration von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Friend WithEvents ITiming As Global.System.Windows.Controls.Image
    
    '''<summary>
    '''IStackTest Name-Feld
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Felddeklaration von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Friend WithEvents IStackTest As Global.System.Windows.Controls.Image
    
    '''<summary>
    '''BStackTest Name-Feld
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Felddeklaration von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Friend WithEvents BStackTest As Global.System.Windows.Controls.Button
    
    '''<summary>
    '''IStackTestButton Name-Feld
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Felddeklaration von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Friend WithEvents IStackTestButton As Global.System.Windows.Controls.Image
    
    '''<summary>
    '''TInfo Name-Feld
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Felddeklaration von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Friend WithEvents TInfo As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''TBBussy Name-Feld
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Felddeklaration von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Friend WithEvents TBBussy As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''StatusbarMemory Name-Feld
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Felddeklaration von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Friend WithEvents StatusbarMemory As Global.System.Windows.Controls.Primitives.StatusBar
    
    '''<summary>
    '''TBCM Name-Feld
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Felddeklaration von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Friend WithEvents TBCM As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''TBUM Name-Feld
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Felddeklaration von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Friend WithEvents TBUM As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''ParFPar Name-Feld
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Felddeklaration von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Friend WithEvents ParFPar As Global.ADwinC_Toolwindow.UCParFPar
End Class
