Imports System.Windows.Forms

Namespace LORVAVEX.MINETRA.WinForms
    ''' <summary>
    ''' Forma base de las ventanas de los programas: la cinta (RibbonControl) arriba y el panel de trabajo (ClientPanel) debajo,
    ''' con las imágenes pequeñas comunes y la barra de progreso de la cinta. Las formas hijas agregan sus páginas y botones en su InitializeComponent.
    ''' </summary>
    Public Class eBookGeneralRibbonForm
        Inherits DevExpress.XtraBars.Ribbon.RibbonForm

        ''' <summary>Lo ponen las formas mientras corre un proceso largo.</summary>
        Protected bEnableEvents As Boolean

        Protected RibbonControl As New DevExpress.XtraBars.Ribbon.RibbonControl
        Protected ClientPanel As New DevExpress.XtraEditors.PanelControl With {.Dock = DockStyle.Fill}
        Protected GeneralSmallImageCollection As New DevExpress.Utils.ImageCollection
        Protected RepositoryItemProgressBar1 As New DevExpress.XtraEditors.Repository.RepositoryItemProgressBar

        Public Sub New()
            Controls.Add(ClientPanel)
            Controls.Add(RibbonControl)
        End Sub
    End Class
End Namespace
