' Builds a submenu of launch links from subkeys of a fixed registry key under the local machine
' hive. Each subkey with a non-empty Shortcut value becomes one child item. The item goes under a
' ToolStripMenuItem or a classic MenuItem, depending on which constructor runs. Each constructor
' walks the subkeys and skips the one named by the caller. It labels each item with the shortcut's
' file name minus extension and keeps the full shortcut string in the item's Tag. Items are first
' gathered in a Collection keyed by label and only then added to the menu, and all share one Click
' handler that hands the Tag to Process.Start.
Imports Microsoft.Win32
Imports System
Imports System.Diagnostics
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms

Public Class LinksHandler

    ''' <summary>
    ''' Filled by whichever constructor runs and keyed by item text, so a later link whose label
    ''' matches an earlier one is refused by Add and dropped. It stays Nothing when no subkey
    ''' qualifies.
    ''' </summary>
    Private LinkCollection As Collection = Nothing
    ''' <summary>
    ''' Only one of these two fields is set per instance, by the constructor that matches the menu
    ''' type.
    ''' </summary>
    Private _TopMenuItem As ToolStripMenuItem = Nothing
    Private _TopMenu_Item As System.Windows.Forms.MenuItem = Nothing

    ' Constructor for MenuItem parameter
    Public Sub New(ByVal TopMenuItem As System.Windows.Forms.MenuItem)
        ' With an empty parentApp, only a subkey whose name is itself empty would be skipped.
        Me.New(TopMenuItem, String.Empty)
    End Sub

    ' Constructor for ToolStripMenu parameter
    Public Sub New(ByVal TopMenuItem As System.Windows.Forms.ToolStripMenuItem)
        Me.New(TopMenuItem, String.Empty)
    End Sub

    ' Constructor for ToolStripMenu parameter
    Public Sub New(ByVal TopMenuItem As System.Windows.Forms.ToolStripMenuItem, ByVal parentApp As String)
        Try
            _TopMenuItem = TopMenuItem
            Dim Installerlinks As Microsoft.Win32.RegistryKey
            Dim iCount As Integer
            Dim shortcut As String
            Dim CurrentKey As Microsoft.Win32.RegistryKey
            Dim SubKey As String()
            Installerlinks = Registry.LocalMachine.OpenSubKey("software\CALTETIX\CALTETIXInstaller\Links")
            ' A missing key, or one with no subkeys, leaves the menu untouched; the key is still
            ' closed further down if it opened.
            If Not (Installerlinks Is Nothing) AndAlso Installerlinks.SubKeyCount > 0 Then
                iCount = 0
                shortcut = String.Empty
                CurrentKey = Nothing
                SubKey = Installerlinks.GetSubKeyNames
                ' The upper bound is read once at loop start and indexes the name array taken just
                ' above.
                For iCount = 0 To Installerlinks.SubKeyCount - 1
                    ' The calling application passes its own subkey name here to leave itself out
                    ' of the list. Key names are compared without regard to case, as the registry
                    ' treats them.
                    If String.Compare(SubKey(iCount), parentApp, True) = 0 Then
                        Continue For
                    End If
                    CurrentKey = Registry.LocalMachine.OpenSubKey("software\CALTETIX\CALTETIXInstaller\Links\" & SubKey(iCount), False)
                    If (CurrentKey IsNot Nothing) Then

                        ' A missing Shortcut value yields the empty default, so that subkey adds
                        ' no item but is still closed.
                        shortcut = CStr(CurrentKey.GetValue("Shortcut", String.Empty))
                        If shortcut <> String.Empty Then
                            Dim item As New ToolStripMenuItem
                            item.Tag = shortcut
                            ' Only leading and trailing quotes are trimmed: a Shortcut of
                            ' "C:\Apps\Tool.exe" in quotes gives the label Tool.
                            item.Text = Path.GetFileNameWithoutExtension(shortcut.Trim(""""c))

                            ' The variable is reused for the icon path; the Tag already holds the
                            ' shortcut, so overwriting it is harmless.
                            shortcut = CStr(CurrentKey.GetValue("IconPath", String.Empty))
                            Dim linkIcon As Icon = Nothing
                            If shortcut <> String.Empty Then
                                ' An unreadable or missing icon file leaves linkIcon Nothing, and
                                ' the item is shown without an image.
                                Try
                                    linkIcon = New Icon(shortcut)
                                Catch ex As Exception

                                End Try

                            End If
                            If Not (linkIcon Is Nothing) Then
                                ' ToBitmap returns a separate bitmap, which is why the icon can be
                                ' disposed immediately afterwards.
                                item.Image = linkIcon.ToBitmap
                                linkIcon.Dispose()
                            End If
                            If LinkCollection Is Nothing Then
                                LinkCollection = New Collection
                            End If
                            Try
                                ' Add throws on a duplicate key, so the Click handler is attached
                                ' only to items that were actually stored.
                                LinkCollection.Add(item, item.Text)
                                AddHandler item.Click, AddressOf Me.mnuLinks_Click
                            Catch ex As Exception
                                ' do nothing
                            End Try

                        End If
                        CurrentKey.Close()
                    End If
                Next
                If LinkCollection IsNot Nothing AndAlso LinkCollection.Count > 0 Then
                    ' Items reach the menu only after the whole walk, in subkey enumeration order.
                    For Each item As ToolStripMenuItem In LinkCollection
                        _TopMenuItem.DropDownItems.Add(item)
                    Next
                End If

            End If
            If Not (Installerlinks Is Nothing) Then Installerlinks.Close()
        Catch ex As Exception
            ' Any exception before the final loop leaves the menu without links, because items are
            ' attached only at the end.
            MsgBox(ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Same registry walk as the ToolStripMenuItem overload, producing classic MenuItem children
    ''' instead.
    ''' </summary>
    Public Sub New(ByVal TopMenuItem As System.Windows.Forms.MenuItem, ByVal parentApp As String)
        Try
            _TopMenu_Item = TopMenuItem
            Dim Installerlinks As Microsoft.Win32.RegistryKey
            Dim iCount As Integer
            Dim shortcut As String
            Dim CurrentKey As Microsoft.Win32.RegistryKey
            Dim SubKey As String()
            Installerlinks = Registry.LocalMachine.OpenSubKey("software\CALTETIX\CALTETIXInstaller\Links")
            If Not (Installerlinks Is Nothing) AndAlso Installerlinks.SubKeyCount > 0 Then
                iCount = 0
                shortcut = String.Empty
                CurrentKey = Nothing
                SubKey = Installerlinks.GetSubKeyNames
                For iCount = 0 To Installerlinks.SubKeyCount - 1
                    If String.Compare(SubKey(iCount), parentApp, True) = 0 Then
                        Continue For
                    End If
                    CurrentKey = Registry.LocalMachine.OpenSubKey("software\CALTETIX\CALTETIXInstaller\Links\" & SubKey(iCount), False)
                    If (CurrentKey IsNot Nothing) Then

                        shortcut = CStr(CurrentKey.GetValue("Shortcut", String.Empty))
                        If shortcut <> String.Empty Then
                            Dim item As New System.Windows.Forms.MenuItem
                            item.Tag = shortcut
                            item.Text = Path.GetFileNameWithoutExtension(shortcut.Trim(""""c))

                            shortcut = CStr(CurrentKey.GetValue("IconPath", String.Empty))
                            Dim linkIcon As Icon = Nothing
                            If shortcut <> String.Empty Then
                                Try
                                    linkIcon = New Icon(shortcut)
                                Catch ex As Exception

                                End Try

                            End If
                            ' The icon is opened and then disposed without being shown, since no
                            ' image is set on the classic MenuItem.
                            If Not (linkIcon Is Nothing) Then linkIcon.Dispose()

                            If LinkCollection Is Nothing Then
                                LinkCollection = New Collection
                            End If
                            Try
                                LinkCollection.Add(item, item.Text)
                                AddHandler item.Click, AddressOf Me.mnuLinks_Click
                            Catch ex As Exception
                                ' do nothing
                            End Try

                        End If
                        CurrentKey.Close()
                    End If
                Next
                If LinkCollection IsNot Nothing AndAlso LinkCollection.Count > 0 Then
                    For Each item As System.Windows.Forms.MenuItem In LinkCollection
                        _TopMenu_Item.MenuItems.Add(item)
                    Next
                End If

            End If
            If Not (Installerlinks Is Nothing) Then Installerlinks.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Serves items from both constructors; the sender's runtime type selects the cast, and the Tag
    ''' holding the Shortcut value is passed to Process.Start.
    ''' </summary>
    Private Sub mnuLinks_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If TypeOf (sender) Is ToolStripMenuItem Then
                Dim mnu As ToolStripMenuItem
                mnu = sender
                ' Tag is typed Object and is converted to String implicitly for Process.Start.
                System.Diagnostics.Process.Start(mnu.Tag)
            Else
                Dim mnu As System.Windows.Forms.MenuItem
                mnu = sender
                System.Diagnostics.Process.Start(mnu.Tag)
            End If
        Catch ex As Exception
            ' A missing target or a failed start is reported in a message box instead of escaping
            ' the click event.
            MsgBox(ex.Message)
        End Try
    End Sub

End Class
