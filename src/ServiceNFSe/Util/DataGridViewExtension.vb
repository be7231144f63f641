Imports System.Reflection
Imports System.Runtime.CompilerServices

Namespace Util
Public Module DataGridViewExtension
    ''' <summary>
    ''' Turns the grid's protected DoubleBuffered on or off, so large grids repaint without flicker.
    ''' </summary>
    <Extension()>
    Public Sub DoubleBuffered(grid As DataGridView, ativar As Boolean)
        GetType(DataGridView).GetProperty("DoubleBuffered", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(grid, ativar, Nothing)
    End Sub
End Module
End Namespace
