Namespace Util
Partial Module Funcoes

    ''' <summary>
    ''' Shows a window as a child of the main MDI window (mdiPai, or the open MDIPrincipal), or on
    ''' its own when no main window is open, and brings it to the front.
    ''' </summary>
    Public Sub novoForm(formulario As Form, Optional mdiPai As Form = Nothing)
        If mdiPai Is Nothing Then mdiPai = Application.OpenForms.OfType(Of MDIPrincipal)().FirstOrDefault()
        If mdiPai IsNot Nothing AndAlso mdiPai.IsMdiContainer Then formulario.MdiParent = mdiPai
        formulario.Show()
        formulario.Activate()
    End Sub

    ''' <summary>
    ''' Enables or disables the main window's menus (a refused release key disables them).
    ''' </summary>
    Public Sub ativarDesativarMenus(ativar As Boolean)
        For Each principal In Application.OpenForms.OfType(Of MDIPrincipal)()
            For Each item As ToolStripItem In principal.MenuPrincipal.Items
                item.Enabled = ativar
            Next
        Next
    End Sub

End Module
End Namespace
