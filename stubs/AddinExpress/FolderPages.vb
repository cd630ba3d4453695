' Stand-in for the add-in framework's Outlook folder property pages (AddinExpress.MSO: ADXOlFolderPage, ADXOlPropertyPage,
' ADXDirtyEventArgs, ADXOlExplorerItemTypes). When a folder's Properties dialog of the Outlook stand-in opens, each folder
' page whose ItemTypes include the folder's default item type is added as a tab (PageTitle) holding its page control;
' the dialog's Apply raises Apply on every page that reports Dirty.
Namespace AddinExpress.MSO

    ''' <summary>Folder default item types; bit n stands for Outlook's OlItemType value n.</summary>
    <Flags()> Public Enum ADXOlExplorerItemTypes
        olMailItem = 1
        olAppointmentItem = 2
        olContactItem = 4
        olTaskItem = 8
        olPostItem = 64
    End Enum

    Public Class ADXDirtyEventArgs
        Inherits EventArgs
        Public Property Dirty As Boolean
    End Class

    ''' <summary>A page of a folder's Properties dialog. OnStatusChange tells the dialog that the page's state changed;
    ''' the dialog then asks Dirty and, on Apply, raises Apply.</summary>
    Public Class ADXOlPropertyPage
        Inherits UserControl

        Public Event Dirty(sender As Object, e As ADXDirtyEventArgs)
        Public Event Apply(sender As Object, e As EventArgs)

        Friend Event StatusChanged As EventHandler

        Public Sub OnStatusChange()
            RaiseEvent StatusChanged(Me, EventArgs.Empty)
        End Sub

        Friend Function IsDirty() As Boolean
            Dim e As New ADXDirtyEventArgs()
            RaiseEvent Dirty(Me, e)
            Return e.Dirty
        End Function

        Friend Sub RaiseApply()
            RaiseEvent Apply(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>Declares a folder page: its tab title, the folder item types it is shown for, and the page class
    ''' (PageType, a full type name in the add-in's assembly) or an existing PageControl.</summary>
    Public Class ADXOlFolderPage
        Inherits Component

        Public Sub New(container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Property PageTitle As String = ""
        Public Property PageType As String = ""
        Public Property PageControl As ADXOlPropertyPage
        Public Property ItemTypes As ADXOlExplorerItemTypes

        ''' <summary>The page control for a dialog: PageControl when set and alive, else a new PageType instance.</summary>
        Friend Function CreatePage(addinAssembly As Reflection.Assembly) As ADXOlPropertyPage
            If PageControl IsNot Nothing AndAlso Not PageControl.IsDisposed Then Return PageControl
            Dim t As Type = addinAssembly.GetType(PageType)
            If t Is Nothing Then Throw New TypeLoadException("Folder page class not found: " & PageType)
            Return DirectCast(Activator.CreateInstance(t), ADXOlPropertyPage)
        End Function
    End Class

End Namespace
