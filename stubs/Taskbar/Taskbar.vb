' STAND-IN for the Windows taskbar progress bar and jump list (shaped like the Windows API Code Pack's
' shell APIs, with the names this program uses). It is not the real thing and shows nothing: it keeps what
' it is given, so tests can read it (ShellTaskbar.Instance.ProgressValue/ProgressMaximum/ProgressState/
' ProgressWindow, and JumpList.Current for the jump list last refreshed).
' Types are in the global namespace, so the program needs no Imports. Only the members it uses are here.
Option Strict Off
Option Explicit On

Imports System.Collections.ObjectModel

Namespace Global

    ''' <summary>The state of the taskbar button's progress bar (values as TBPFLAG).</summary>
    Public Enum TaskbarProgressState
        NoProgress = 0
        Indeterminate = 1
        Normal = 2
        [Error] = 4
        Paused = 8
    End Enum

    ''' <summary>The taskbar. Remembers the progress last set.</summary>
    Public NotInheritable Class ShellTaskbar

        Private Shared ReadOnly _instance As New ShellTaskbar()
        Private ReadOnly _sync As New Object()
        Private _value As Integer
        Private _maximum As Integer
        Private _state As TaskbarProgressState = TaskbarProgressState.NoProgress
        Private _window As IntPtr

        Private Sub New()
        End Sub

        ''' <summary>The stand-in takes jump lists and progress everywhere; it shows nothing.</summary>
        Public Shared ReadOnly Property IsPlatformSupported As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>The single taskbar object.</summary>
        Public Shared ReadOnly Property Instance As ShellTaskbar
            Get
                Return _instance
            End Get
        End Property

        ''' <summary>Shows value out of maximum on the given window's button.</summary>
        Public Sub SetProgressValue(ByVal value As Integer, ByVal maximum As Integer, ByVal windowHandle As IntPtr)
            SyncLock _sync
                _value = value
                _maximum = maximum
                _window = windowHandle
            End SyncLock
        End Sub

        ''' <summary>Sets the progress state of the given window's button.</summary>
        Public Sub SetProgressState(ByVal state As TaskbarProgressState, ByVal windowHandle As IntPtr)
            SyncLock _sync
                _state = state
                _window = windowHandle
            End SyncLock
        End Sub

        ''' <summary>Sets the progress state of the application's main window button
        ''' (ProgressWindow becomes IntPtr.Zero).</summary>
        Public Sub SetProgressState(ByVal state As TaskbarProgressState)
            SetProgressState(state, IntPtr.Zero)
        End Sub

        ''' <summary>The value last given to SetProgressValue.</summary>
        Public ReadOnly Property ProgressValue As Integer
            Get
                SyncLock _sync
                    Return _value
                End SyncLock
            End Get
        End Property

        ''' <summary>The maximum last given to SetProgressValue.</summary>
        Public ReadOnly Property ProgressMaximum As Integer
            Get
                SyncLock _sync
                    Return _maximum
                End SyncLock
            End Get
        End Property

        ''' <summary>The state last set; NoProgress at first.</summary>
        Public ReadOnly Property ProgressState As TaskbarProgressState
            Get
                SyncLock _sync
                    Return _state
                End SyncLock
            End Get
        End Property

        ''' <summary>The window handle of the last call (IntPtr.Zero for the main window).</summary>
        Public ReadOnly Property ProgressWindow As IntPtr
            Get
                SyncLock _sync
                    Return _window
                End SyncLock
            End Get
        End Property
    End Class

    ''' <summary>The application's jump list. Refresh makes it JumpList.Current.</summary>
    Public NotInheritable Class JumpList

        Private Shared ReadOnly _currentLock As New Object()
        Private Shared _current As JumpList
        Private ReadOnly _categories As New List(Of JumpListCustomCategory)
        Private ReadOnly _tasks As New List(Of JumpListTask)

        Private Sub New()
        End Sub

        ''' <summary>A new, empty jump list for the application.</summary>
        Public Shared Function CreateJumpList() As JumpList
            Return New JumpList()
        End Function

        ''' <summary>The jump list as last refreshed (a copy of its lists at that time), or Nothing.</summary>
        Public Shared ReadOnly Property Current As JumpList
            Get
                SyncLock _currentLock
                    Return _current
                End SyncLock
            End Get
        End Property

        Public Sub AddCustomCategories(ByVal ParamArray customCategories As JumpListCustomCategory())
            _categories.AddRange(customCategories)
        End Sub

        Public Sub AddUserTasks(ByVal ParamArray tasks As JumpListTask())
            _tasks.AddRange(tasks)
        End Sub

        ''' <summary>Publishes this jump list: JumpList.Current becomes a copy of it.</summary>
        Public Sub Refresh()
            Dim copy As New JumpList()
            copy._categories.AddRange(_categories)
            copy._tasks.AddRange(_tasks)
            SyncLock _currentLock
                _current = copy
            End SyncLock
        End Sub

        Public ReadOnly Property CustomCategories As ReadOnlyCollection(Of JumpListCustomCategory)
            Get
                Return _categories.AsReadOnly()
            End Get
        End Property

        Public ReadOnly Property UserTasks As ReadOnlyCollection(Of JumpListTask)
            Get
                Return _tasks.AsReadOnly()
            End Get
        End Property
    End Class

    ''' <summary>A named category of jump list items.</summary>
    Public NotInheritable Class JumpListCustomCategory

        Private ReadOnly _items As New List(Of IJumpListItem)

        Public Sub New(ByVal categoryName As String)
            Me.Name = categoryName
        End Sub

        Public ReadOnly Property Name As String

        ''' <summary>Adds the items; Nothing entries (unused slots of an array) are skipped.</summary>
        Public Sub AddJumpListItems(ByVal ParamArray items As IJumpListItem())
            For Each item In items
                If item IsNot Nothing Then _items.Add(item)
            Next
        End Sub

        Public ReadOnly Property JumpListItems As ReadOnlyCollection(Of IJumpListItem)
            Get
                Return _items.AsReadOnly()
            End Get
        End Property
    End Class

    ''' <summary>An item of a custom category.</summary>
    Public Interface IJumpListItem
        Property Path As String
    End Interface

    ''' <summary>An entry of the Tasks category.</summary>
    Public MustInherit Class JumpListTask
    End Class

    ''' <summary>A link that starts Path with Arguments.</summary>
    Public Class JumpListLink
        Inherits JumpListTask
        Implements IJumpListItem

        Public Sub New(ByVal pathValue As String, ByVal titleValue As String)
            Me.Path = pathValue
            Me.Title = titleValue
        End Sub

        Public Property Title As String
        Public Property Path As String Implements IJumpListItem.Path
        Public Property Arguments As String
        Public Property IconReference As Global.IconReference
    End Class

    ''' <summary>An icon in a file: the resource at Index of the file at Path.</summary>
    Public Structure IconReference
        Public Sub New(ByVal refPath As String, ByVal refIndex As Integer)
            Me.Path = refPath
            Me.Index = refIndex
        End Sub

        Public ReadOnly Property Path As String
        Public ReadOnly Property Index As Integer

        ''' <summary>"path,index", as Windows writes icon locations.</summary>
        Public Overrides Function ToString() As String
            Return Path & "," & Index.ToString(Globalization.CultureInfo.InvariantCulture)
        End Function
    End Structure

End Namespace
