''' <summary>
''' Base form of the programs: a status strip at the top, one at the bottom with the status label.
''' </summary>
Public Class Form_Pusta
    Inherits Form

    Public SS_Gorny As New StatusStrip With {.Dock = DockStyle.Top}
    Public SS_Dolny As New StatusStrip With {.Dock = DockStyle.Bottom}
    Public TSL_Status As New ToolStripStatusLabel With {.Spring = True}
    Public _Form_Opcje As New Control

    Public Sub New()
        SS_Dolny.Items.Add(TSL_Status)
        Controls.Add(SS_Gorny)
        Controls.Add(SS_Dolny)
    End Sub
End Class
