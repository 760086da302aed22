''' <summary>
''' Example of the 2D library: plots y = f(x) for the formula given on the command line (x*x
''' when there is none), its real and imaginary parts, on a Visor2DMultiGraph.
''' </summary>
Public Class Plot2DForm
    Inherits Form

    Public ReadOnly Visor As Visor2DMultiGraph
    Public ReadOnly Storage As New Storage2DParseU

    Public Sub New(ByVal formula As String)
        Text = "y = " & formula
        ClientSize = New Size(640, 480)
        Dim plot As New Panel
        plot.SetBounds(0, 0, 640, 480)
        plot.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Controls.Add(plot)
        Visor = New Visor2DMultiGraph(plot)
        AddHandler Visor.SendMessage, Sub(sender, message) Text = "y = " & formula & "  (" & message & ")"
        Storage.StrToParse = formula
        Visor.Add(Storage, True)
        Visor.Redraw()
    End Sub

    Public Shared Sub Main(ByVal args() As String)
        Application.Run(New Plot2DForm(If(args.Length > 0, String.Join(" ", args), "x*x")))
    End Sub
End Class
