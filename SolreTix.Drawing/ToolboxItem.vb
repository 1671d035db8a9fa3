' Defines the base class for drawing tools and the list that holds them. Each tool is bound to a
' Project when it is constructed, takes its stylus from that project, and reports changes to its
' Inactive, Active or Suspended state through StateChanged. ToolboxItems loads tools from an
' add-on assembly: it finds the single type implementing IAddonProvider, creates it, and
' constructs each tool type that the provider lists, passing the project as the argument. A tool
' offers toolbars by also implementing IToolbarsProvider, which HasToolbars and Toolbars detect at
' run time. ToolboxItems.Transform pushes one view matrix to every tool.
#Region " Imports "

Imports System.Reflection
Imports Microsoft.StylusInput

#End Region

Public MustInherit Class ToolboxItem
    Implements IDisposable

#Region " Members "

    ''' <summary>
    ''' Raised by every State assignment, including one that sets the same value again; it carries
    ''' no arguments, so handlers must read State themselves.
    ''' </summary>
    Public Event StateChanged()

    Private WithEvents _Project As Project

    Private _State As States

    ''' <summary>
    ''' Reads the stylus from the owning Project on each call, so it follows whatever that project
    ''' currently holds and needs a non-null project.
    ''' </summary>
    Public ReadOnly Property Stylus() As RealTimeStylus
        Get
            Return Project.Stylus
        End Get
    End Property

    Public ReadOnly Property Project() As Project
        Get
            Return _Project
        End Get
    End Property

    Property State() As States
        Get
            Return _State
        End Get
        Set(ByVal Value As States)
            _State = Value
            RaiseEvent StateChanged()
        End Set
    End Property

    Public MustOverride ReadOnly Property Name() As String

    Public MustOverride ReadOnly Property Description() As String

    Public Enum States
        Inactive
        Active
        Suspended
    End Enum

#End Region

#Region " Construct "

    ''' <summary>
    ''' ToolboxItems.Add creates add-on tools with Activator.CreateInstance and a single Project
    ''' argument, so each derived tool needs a public constructor that takes a Project.
    ''' </summary>
    Protected Sub New(ByVal Project As Project)
        Me._Project = Project
    End Sub

#End Region

#Region " Appearance "

    ''' <summary>
    ''' Overridable appearance defaults; ToolboxIcon stays Nothing unless a tool overrides it, so
    ''' code that shows icons has to allow for a missing image.
    ''' </summary>
    Public Overridable ReadOnly Property Category() As String
        Get
            Return "Misc"
        End Get
    End Property

    Public Overridable ReadOnly Property Cursor() As Cursor
        Get
            Return Cursors.Arrow
        End Get
    End Property

    Public Overridable ReadOnly Property ToolboxIcon() As Bitmap
        Get
            Return Nothing
        End Get
    End Property

#End Region

#Region " IDispose "

    ''' <summary>
    ''' Empty in the base class; it is Overridable so that a tool can release its own resources.
    ''' </summary>
    Public Overridable Sub Dispose() Implements IDisposable.Dispose
    End Sub

#End Region

#Region " Toolbar Issues "

    ''' <summary>
    ''' Detected by type: a tool offers toolbars only by implementing IToolbarsProvider itself, and
    ''' Toolbars then returns the same object seen through that interface, or Nothing otherwise.
    ''' </summary>
    Public ReadOnly Property HasToolbars() As Boolean
        Get
            Return TypeOf Me Is IToolbarsProvider
        End Get
    End Property

    Public ReadOnly Property Toolbars() As IToolbarsProvider
        Get
            If Me.HasToolbars Then Return Me
            Return Nothing
        End Get
    End Property

#End Region

#Region " Tool Transform "

    ''' <summary>
    ''' Starts as an identity matrix; ToolboxItems.Transform replaces it with a view matrix that all
    ''' tools share.
    ''' </summary>
    Dim _Transform As New Drawing2D.Matrix

    Public Overridable Property Transform() As Drawing2D.Matrix
        Get
            Return _Transform
        End Get
        Set(ByVal Value As Drawing2D.Matrix)
            _Transform = Value
        End Set
    End Property

#End Region

End Class

''' <summary>
''' Keeps tools in an ArrayList; the Item properties cast each entry back to ToolboxItem, so every
''' entry is expected to be a tool.
''' </summary>
<Serializable()> _
Public Class ToolboxItems
    Inherits ArrayList

#Region " Construct "

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region " Add Methods "

    Public Overloads Function Add(ByVal Tool As ToolboxItem) As Integer
        Return MyBase.Add(Tool)
    End Function

    ''' <summary>
    ''' Loads the assembly from a file path and passes it to the Assembly overload; an exception
    ''' from LoadFrom itself is not caught here, only errors inside that overload are.
    ''' </summary>
    Public Overloads Sub Add(ByVal Filename As String, ByVal Project As Project)
        Dim Descriptor As Assembly = Assembly.LoadFrom(Filename)
        Me.Add(Descriptor, Project)
    End Sub

    ''' <summary>
    ''' Adds every tool type named by the assembly's IAddonProvider. Tools are appended one at a
    ''' time, so if a later tool fails to construct, the ones already added stay in the list. An
    ''' assembly with no provider adds nothing.
    ''' </summary>
    Public Overloads Sub Add(ByVal FromAssembly As Assembly, ByVal Project As Project)
        Try
            Dim Criteria As String() = {GetType(IAddonProvider).FullName}
            Dim IntTypeFilter As New TypeFilter(AddressOf Me.InterfaceTypeFilter)

            Dim AppTypes As Type() = FromAssembly.GetTypes()
            ' Providers are counted over the whole assembly, since each type lists the interface once.
            Dim Providers As Integer = Array.FindAll(AppTypes, Function(T) T.FindInterfaces(IntTypeFilter, Criteria(0)).Length > 0).Length
            For A As Integer = 0 To AppTypes.GetUpperBound(0)
                Dim Interfaces As Type() = AppTypes(A).FindInterfaces(IntTypeFilter, GetType(IAddonProvider).FullName)
                If Interfaces.Length > 0 Then

                    ' Exactly one provider is required; with two or more, the first matching type
                    ' goes straight to the Else branch and nothing is created.
                    If Providers = 1 Then
                        Try
                            ' Needs a public parameterless constructor; without one,
                            ' GetConstructor returns Nothing, and the failing Invoke call ends up
                            ' in the general catch below.
                            Dim oAddOn As Object = AppTypes(A).GetConstructor(Type.EmptyTypes).Invoke(Nothing)
                            Dim oIAddon As IAddonProvider = DirectCast(oAddOn, IAddonProvider)
                            For Each ToolboxItemType As Type In oIAddon.ToolboxItems
                                ' Each listed type is constructed with the project as its single
                                ' argument, matching ToolboxItem's constructor.
                                MyBase.Add(Activator.CreateInstance(ToolboxItemType, New Object() {Project}))
                            Next
                        Catch ex As InvalidCastException
                            ' Both catches wrap the failure in AddonLibraryLoadFailedException
                            ' with the assembly attached, and the outer handlers then receive it.
                            Throw New AddonLibraryLoadFailedException(FromAssembly, _
                                                                     "A type was found in this assembly which derives from 'IAddonProvider' but the instantiated object's could not be converted to the dervied interface.")
                        Catch ex As Exception
                            Throw New AddonLibraryLoadFailedException(FromAssembly, _
                                                                     "A type was found in this assembly which derives from 'IAddOnProvder' but an unknown exception was thrown.  Be sure the deriving type has a parameter-less constructor and that no exception are thrown within the constructor." & ControlChars.NewLine & ControlChars.NewLine & _
                                                                     "Exception information:" & ControlChars.NewLine & _
                                                                     ex.ToString())
                        End Try

                    Else
                        Throw New AddonLibraryLoadFailedException(FromAssembly, _
                                                                  "This assembly should contain only one type which derives from interface 'IAddonProvider', but this assembly contains " & Providers & " types which derive from that interface.")
                    End If

                End If
            Next
        Catch ex As FriendlyException
            ' A FriendlyException is shown to the user in a dialog; any other exception is dropped
            ' and the method returns normally, so the caller sees no error in either case.
            ex.ShowExceptionDialog()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' TypeFilter callback for FindInterfaces: matches an interface whose ToString text equals the
    ''' criterion, which here is IAddonProvider's full name.
    ''' </summary>
    Private Function InterfaceTypeFilter(ByVal m As Type, ByVal Criteria As Object) As Boolean
        If m.ToString() = Criteria.ToString() Then Return True
        Return False
    End Function

#End Region

#Region " Indexers "

    ''' <summary>
    ''' Casts on read; an index outside 0..Count-1 throws from the ArrayList.
    ''' </summary>
    Public Overloads Property Item(ByVal Index As Integer) As ToolboxItem
        Get
            Return CType(MyBase.Item(Index), ToolboxItem)
        End Get
        Set(ByVal Value As ToolboxItem)
            MyBase.Item(Index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Case-insensitive lookup that returns the first tool whose Name matches, for example "pen"
    ''' finds a tool named "Pen"; with no match the property ends without a Return and yields
    ''' Nothing.
    ''' </summary>
    Public Overloads ReadOnly Property Item(ByVal Name As String) As ToolboxItem
        Get
            For A As Integer = 0 To Me.Count - 1
                If Me.Item(A).Name.ToLower() = Name.ToLower() Then
                    Return Me.Item(A)
                End If
            Next
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Assigns the same Matrix object to every tool; through the base setter they all hold that one
    ''' reference, so later changes to the matrix reach every tool.
    ''' </summary>
    Public Sub Transform(ByVal Matrix As Drawing2D.Matrix)
        For A As Integer = 0 To Me.Count - 1
            Me.Item(A).Transform = Matrix
        Next
    End Sub

End Class
