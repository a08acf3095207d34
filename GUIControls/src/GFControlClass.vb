' Base class for lightweight, self-drawn controls hosted by a GFControlContainer, linked into a
' tree through ParentControl and a private child list. Mouse and click input enters at the Global_
' methods, which test the point against Rect, pass it to the topmost matching child, and call this
' control's own Handler_ method only when no child takes it. Painting runs the other way: this
' control first, then its children in ascending zOrder, then Handler_PaintForeground. Key events
' go to the focused control, or are searched for through the children. Each instance's ThreadLock
' guards its child list, and AddControl shifts a child's Rect by the parent's position so that
' every Rect in the tree shares one coordinate space.
Imports System.Drawing
Imports System.Windows.Forms

Public MustInherit Class GFControlClass
	Implements IComparable(Of GFControlClass)

	Public Enum KeyboardBehavior_Enum
		LimitedToControl
		ChildControlsAlso
	End Enum

	Public Enum ManageDPI_ConditionsEnum
		Normal

		''' <summary>
		''' GFControlContainer will never call addControl_ScaleByDPI. You have to do it yourself!
		''' </summary>
		DontScaleCtrlRectEVER
	End Enum

	''' <summary>
	''' Bounds in the same coordinate space as the container's paint and mouse events, so hit tests
	''' compare event X and Y with it directly.
	''' </summary>
	Public Rect As System.Drawing.Rectangle
	''' <summary>
	''' Holds either the GFControlContainer or a parent GFControlClass, and stays Nothing until the
	''' control is added; FindContainer and IsParentControl climb these links.
	''' </summary>
	Public ParentControl As Object
	''' <summary>
	''' Read and changed only under ThreadLock; the Sort calls in the mouse and paint paths reorder
	''' it in place.
	''' </summary>
	Private ChildControls As New List(Of GFControlClass)


	Public TypeString As String
	Public Name As String

	Protected wHasFocus As Boolean


	''' <summary>
	''' With ChildControlsAlso, a focused control first forwards each key event to all of its
	''' children, ignoring their results, and then handles the event itself.
	''' </summary>
	Public KeyboardBehavior As KeyboardBehavior_Enum

	''' <summary>
	''' DPI_DesignTime will be applied
	''' </summary>
	Public ManageDPI As Boolean
	''' <summary>
	''' DontScaleCtrlRectEVER makes ControlTranslateRectangle always offset by the parent's raw
	''' position.
	''' </summary>
	Public ManageDPI_Conditions As ManageDPI_ConditionsEnum

	Public Visible As Boolean = True
	Public Enabled As Boolean = True

	Public HandlingMouseDown As Boolean
	Public Tag As Object
	Public SmoothingMode As Drawing2D.SmoothingMode = Drawing2D.SmoothingMode.Default

	''' <summary>
	''' Calls into children take the child's lock while this one is still held, so locks are always
	''' taken from parent to child.
	''' </summary>
	Protected ThreadLock As New Object

	''' <summary>
	''' AddControl subscribes the parent to each child's GotFocus and re-raises it with the original
	''' sender, so a focus change reaches the root of the tree.
	''' </summary>
	Public Event GotFocus(ByVal Sender As Object)
	Public Property HasFocus() As Boolean
		Get
			Return wHasFocus
		End Get
		Set(ByVal value As Boolean)
			wHasFocus = value

			If value = True Then
				SetFocus()
			Else
				ClearFocus()
			End If
		End Set
	End Property

	Private Sub GotFocus_Handler(ByVal sender As Object)
		RaiseEvent GotFocus(sender)
	End Sub

	Public Overridable Sub SetFocus()
		RaiseEvent GotFocus(Me)
		wHasFocus = True
	End Sub

	Public Overridable Sub ClearFocus()

	End Sub


	Private prevClip As System.Drawing.RectangleF
	Public MustOverride Sub Handler_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs)
	Public MustOverride Sub Handler_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
	Public MustOverride Sub Handler_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
	Public MustOverride Sub Handler_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

	Public MustOverride Function Handler_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) As Boolean

	Protected MustOverride Sub ScaleByDPI(Optional ByVal KeepPosition As Boolean = False)

	''' <summary>
	''' These flags make Created and ScaleByDPI run at most once per instance, even if the control
	''' is added again.
	''' </summary>
	Dim wasCreated As Boolean
	Dim wasScaled As Boolean

	Protected Overridable Sub Created()

	End Sub

	Public Sub addControl_Created()
		If wasCreated = False Then
			Created()
			wasCreated = True
		End If
	End Sub

	Public Sub addControl_ScaleByDPI(Optional ByVal KeepPosition As Boolean = False)
		If wasScaled = False Then
			Me.ScaleByDPI(KeepPosition)
			wasScaled = True
		End If
	End Sub

	''' <summary>
	''' Returns a copy, so callers can iterate it without the lock and are unaffected by later adds,
	''' removes or sorts.
	''' </summary>
	Public Function GetChildControls() As List(Of GFControlClass)
		SyncLock ThreadLock
			Dim tmp As New List(Of GFControlClass)
			tmp.AddRange(ChildControls)
			Return tmp
		End SyncLock
	End Function

	Public Overridable Sub SetToolTip(ByVal Sender As GFControlContainer, ByVal wToolTip As ToolTip)
		wToolTip.SetToolTip(Sender, "")
	End Sub

	Public Overridable Sub ResetControl()

	End Sub

	''' <summary>
	''' Grows the area by one pixel above and to the left; for a Rect of (10,20,100,50) it
	''' invalidates (9,19,101,51), keeping the right edge at 110 and the bottom at 70. Does nothing
	''' while the control is not attached to a container.
	''' </summary>
	Public Overridable Sub Redraw()
		Dim tmpContainer As GFControlContainer = Me.FindContainer
		If tmpContainer Is Nothing Then Exit Sub

		Dim tmpRect As Rectangle = Me.Rect
		tmpRect.Offset(-1, -1)
		tmpRect.Size = New Size(tmpRect.Width + 1, tmpRect.Height + 1)

		tmpContainer.Invalidate(tmpRect)
	End Sub

	Protected Function FindContainer() As GFControlContainer
		SyncLock ThreadLock
			If Me.ParentControl Is Nothing Then
				Try
					Throw New Exception("FindContainer::ParentControl is empty")
				Catch ex As Exception
					Dim errorstring As String = ex.Message + Chr(13) + Chr(10) + _
							ex.Source + Chr(13) + Chr(10) + _
							ex.StackTrace + Chr(13) + Chr(10) + Chr(13) + Chr(10)
				End Try
				' Not added to a container yet: Redraw and the other callers expect Nothing.
				Return Nothing
			End If

			If TypeOf ParentControl Is GFControlContainer Then
				Return DirectCast(ParentControl, GFControlContainer)
			Else
				Return DirectCast(ParentControl, GFControlClass).FindContainer
			End If
		End SyncLock
	End Function

	''' <summary>
	''' Order matters: ParentControl is set before Created and ScaleByDPI run, and the Rect is
	''' translated into the parent's space before it is scaled. The child becomes visible to event
	''' routing only at the final Add.
	''' </summary>
	Public Sub AddControl(ByVal Ctrl As GFControlClass, Optional ByVal KeepPosition As Boolean = False)
		SyncLock ThreadLock
			Ctrl.ParentControl = Me
			ControlTranslateRectangle(Ctrl)

			Ctrl.addControl_Created()

			AddHandler Ctrl.GotFocus, AddressOf GotFocus_Handler


			If Me.ManageDPI = True Then
				Ctrl.ManageDPI = True
				Ctrl.addControl_ScaleByDPI(KeepPosition)
			End If

			ChildControls.Add(Ctrl)
		End SyncLock
	End Sub

	''' <summary>
	''' Overriding this function can be used to change how the child control gets positioned based on a grid or other calculations.
	''' </summary>
	Public Overridable Sub ControlTranslateRectangle(ByVal Ctrl As GFControlClass)
		' Once the parent has been DPI-scaled, its position is unscaled before offsetting. The
		' child is then still in unscaled units, which its own ScaleByDPI converts, since this
		' branch requires the parent's ManageDPI.
		If (Ctrl.ManageDPI_Conditions <> ManageDPI_ConditionsEnum.DontScaleCtrlRectEVER) AndAlso
		 (Me.wasScaled And Me.ManageDPI) Then
			Ctrl.Rect.Offset(DPI.UnScaleX(Me.Rect.X), DPI.UnScaleY(Me.Rect.Y))
		Else
			Ctrl.Rect.Offset(Me.Rect.X, Me.Rect.Y)
		End If
	End Sub

	''' <summary>
	''' The control's ParentControl is cleared even when it is not in this list.
	''' </summary>
	Public Sub RemoveControl(ByVal Ctrl As GFControlClass)
		SyncLock ThreadLock
			Ctrl.ParentControl = Nothing
			ChildControls.Remove(Ctrl)
		End SyncLock
	End Sub

	''' <summary>
	''' An index out of range makes the list indexer throw before anything is changed.
	''' </summary>
	Public Sub RemoveControl(ByVal Index As Int32)
		SyncLock ThreadLock
			ChildControls(Index).ParentControl = Nothing
			ChildControls.RemoveAt(Index)
		End SyncLock
	End Sub

	Public Sub RemoveAllControls()
		SyncLock ThreadLock
			For Each wControl As GFControlClass In ChildControls
				wControl.ParentControl = Nothing
			Next
			ChildControls.Clear()
		End SyncLock
	End Sub

	''' <summary>
	''' A child Rect is stored in the shared space rather than relative to this control, so the
	''' whole subtree needs the same shift; Handler_OffsetRectangle lets a subclass move any other
	''' geometry it keeps.
	''' </summary>
	Public Sub OffsetRectangle(ByVal addX As Integer, ByVal addY As Integer)
		Me.Rect.Offset(addX, addY)

		Handler_OffsetRectangle(addX, addY)

		SyncLock ThreadLock
			For Each Item As GFControlClass In ChildControls
				Item.OffsetRectangle(addX, addY)
			Next
		End SyncLock
	End Sub

	''' <summary>
	''' For example, Top 30 and Y 50 give an offset of 20, applied to this control and all its
	''' descendants.
	''' </summary>
	Public Sub SetRectangleTop(ByVal Y As Integer)
		Dim newY As Integer = Y - Me.Rect.Top
		Me.OffsetRectangle(0, newY)
	End Sub

	Public Sub SetRectangleLeft(ByVal X As Integer)
		Dim newX As Integer = X - Me.Rect.Left
		Me.OffsetRectangle(newX, 0)
	End Sub

	''' <summary>
	''' Depth-first search that matches a control at any depth below this one.
	''' </summary>
	Public Function IsChildControl(ByVal wCtrl As GFControlClass) As Boolean
		SyncLock ThreadLock
			For Each Ctrl As GFControlClass In ChildControls
				If Ctrl Is wCtrl Then Return True
				If Ctrl.IsChildControl(wCtrl) = True Then Return True
			Next

			Return False
		End SyncLock
	End Function

	''' <summary>
	''' Climbs the ParentControl links and returns True if any ancestor is the given control. It
	''' returns False at a GFControlContainer that doesn't match, and throws when called on an
	''' unattached control.
	''' </summary>
	Public Function IsParentControl(ByVal wControl As Object) As Boolean
		SyncLock ThreadLock

			If Me.ParentControl Is Nothing Then
				Throw New Exception("GFControlClass::IsParentControl - ParentControl is null")
			End If

			If wControl Is Me.ParentControl Then
				Return True
			ElseIf TypeOf wControl Is GUIControls.GFControlClass Then
				' The question goes up to the parent; the container at the top ends it.
				Return TypeOf Me.ParentControl Is GFControlClass AndAlso DirectCast(Me.ParentControl, GFControlClass).IsParentControl(wControl)
			Else
				Throw New Exception("GFControlClass::IsParentControl - Type not supported:" + vbCrLf + wControl.GetType.ToString)
			End If

		End SyncLock
	End Function

	''' <summary>
	''' Children are tried in list order, with no sort and no Visible check, and the first enabled
	''' child containing the point receives the click. True means this subtree took the click; a
	''' disabled control returns False at once.
	''' </summary>
	Public Function Global_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs) As Boolean


		SyncLock ThreadLock
			If Me.Rect.Contains(X, Y) And Enabled Then
				For Each Item As GFControlClass In ChildControls
					If Item.Rect.Contains(X, Y) And Item.Enabled Then
						Item.Global_Click(sender, X, Y, Button)
						Return True
					End If
				Next

				Handler_Click(sender, X, Y, Button)
				Return True
			End If

		End SyncLock
		Return False
	End Function

	Public Function Global_DoubleClick(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs) As Boolean
		SyncLock ThreadLock
			If Me.Rect.Contains(X, Y) And Me.Enabled Then
				For Each Item As GFControlClass In ChildControls
					If Item.Rect.Contains(X, Y) And Item.Enabled Then
						Item.Global_DoubleClick(sender, X, Y, Button)
						Return True
					End If
				Next

				Handler_DoubleClick(sender, X, Y, Button)
				Return True
			End If
		End SyncLock
		Return False
	End Function

	''' <summary>
	''' Returning True stops both the children and this control's own Handler_MouseDown, yet the
	''' press still counts as consumed.
	''' </summary>
	Public Overridable Function Preview_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
		Return False
	End Function
	''' <summary>
	''' Sorting and then walking backwards gives the child with the highest zOrder, the one drawn on
	''' top, the first chance at the press.
	''' </summary>
	Public Function Global_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
		SyncLock ThreadLock
			If Me.Rect.Contains(e.X, e.Y) And Enabled Then
				If Not Preview_MouseDown(sender, e) Then
					ChildControls.Sort()
					For Index = ChildControls.Count - 1 To 0 Step -1
						Dim Item As GFControlClass = ChildControls.Item(Index)
						If Item.Visible And Item.Enabled Then
							If Item.Rect.Contains(e.X, e.Y) Then
								Item.Global_MouseDown(sender, e)
								Return True
							End If
						End If
					Next

					Handler_MouseDown(sender, e)
				End If
				Return True
			End If
		End SyncLock

		Return False
	End Function

	Public Overridable Function Preview_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal PrevHoverCtrl As GFControlClass) As Boolean
		Return False
	End Function
	''' <summary>
	''' Returns the deepest control under the cursor, which the caller passes back as PrevHoverCtrl
	''' on the next move so that Handler_MouseEnter fires only on a change. Enabled is not tested
	''' here. When Preview returns True, the children are skipped but this control still handles the
	''' move.
	''' </summary>
	Public Function Global_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal PrevHoverCtrl As GFControlClass) As GFControlClass

		Dim retCtrl As GFControlClass

		SyncLock ThreadLock

			If Me.Rect.Contains(e.X, e.Y) Then

				If Not Preview_MouseMove(sender, e, PrevHoverCtrl) Then
					ChildControls.Sort()
					For Index = ChildControls.Count - 1 To 0 Step -1
						Dim Item As GFControlClass = ChildControls.Item(Index)
						If Item.Visible Then
							If Item.Rect.Contains(e.X, e.Y) Then
								retCtrl = Item.Global_MouseMove(sender, e, PrevHoverCtrl)
								Return retCtrl
							End If
						End If
					Next
				End If

				If PrevHoverCtrl IsNot Me Then
					Handler_MouseEnter(sender, Nothing)
				End If
				Handler_MouseMove(sender, e)

				retCtrl = Me
			Else
				retCtrl = Nothing

			End If
		End SyncLock

		Return retCtrl
	End Function

	Public Overridable Function Preview_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
		Return False
	End Function
	''' <summary>
	''' Mirrors Global_MouseDown, including the zOrder walk and the Preview short-circuit.
	''' </summary>
	Public Function Global_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean

		SyncLock ThreadLock

			If Me.Rect.Contains(e.X, e.Y) And Enabled Then

				If Not Preview_MouseUp(sender, e) Then
					ChildControls.Sort()
					For Index = ChildControls.Count - 1 To 0 Step -1
						Dim Item As GFControlClass = ChildControls.Item(Index)
						If Item.Visible And Item.Enabled Then
							If Item.Rect.Contains(e.X, e.Y) Then
								Item.Global_MouseUp(sender, e)
								Return True
							End If
						End If
					Next

					Handler_MouseUp(sender, e)
				End If
				Return True
			End If
		End SyncLock

		Return False
	End Function

	''' <summary>
	''' Only forwards the event; the caller decides when enter and leave happen.
	''' </summary>
	Public Sub Global_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
		Handler_MouseEnter(sender, e)
	End Sub

	Public Sub Global_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
		Handler_MouseLeave(sender, e)
	End Sub

	''' <summary>
	''' Transform and smoothing are reset before each control's handler so that settings left by a
	''' parent don't carry over. If Handler_Paint returns False, the clip saved here is restored
	''' before the children draw. Children are painted in ascending zOrder, so higher values end up
	''' on top, and the foreground is drawn over them.
	''' </summary>
	Public Sub Global_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
		Dim iX As Integer

		SyncLock ThreadLock

			If Me.Visible Then
				If e.ClipRectangle.IntersectsWith(Me.Rect) Then
					prevClip = e.Graphics.ClipBounds

					e.Graphics.ResetTransform()
					e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.Default

					If Not Handler_Paint(sender, e) Then
						e.Graphics.SetClip(prevClip)
					End If

					ChildControls.Sort()

					For iX = 0 To ChildControls.Count - 1
						If ChildControls.Item(iX).Visible Then
							If e.ClipRectangle.IntersectsWith(ChildControls.Item(iX).Rect) Then
								ChildControls.Item(iX).Global_Paint(sender, e)
							End If
						End If
					Next

					Handler_PaintForeground(sender, e)
				End If
			End If

		End SyncLock
	End Sub

	''' <summary>
	''' A prevClip of zero width means this control has not been painted yet, so the clip is cleared
	''' entirely instead.
	''' </summary>
	Protected Sub ResetClip(ByVal g As Graphics)
		If prevClip.Width > 0F Then
			g.SetClip(prevClip)
		Else
			g.ResetClip()
		End If
	End Sub

	''' <summary>
	''' Numbering starts at 1, so False equals 3 and the default value 0 is not a member.
	''' </summary>
	Public Enum KeyboardEvent_Result
		Processed = 1
		Processed_Allow_Parent_Processing
		[False]
	End Enum
	''' <summary>
	''' A focused control handles the key itself. Otherwise the first visible, enabled child
	''' returning anything but False decides the result, and Processed_Allow_Parent_Processing also
	''' runs this control's handler with that child as sender.
	''' </summary>
	Public Function Global_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) As KeyboardEvent_Result
		SyncLock ThreadLock
			If Enabled = False Then Return KeyboardEvent_Result.False

			If HasFocus Then
				If KeyboardBehavior = KeyboardBehavior_Enum.ChildControlsAlso Then
					For Each Ctrl As GFControlClass In ChildControls
						Ctrl.Global_KeyDown(Me, e)
					Next
				End If

				Return Handler_KeyDown(sender, e)
			Else
				For Each Ctrl As GFControlClass In ChildControls
					If Ctrl.Visible And Ctrl.Enabled Then
						Select Case Ctrl.Global_KeyDown(sender, e)
							Case KeyboardEvent_Result.False
								Continue For

							Case KeyboardEvent_Result.Processed_Allow_Parent_Processing
								Return Handler_KeyDown(Ctrl, e)

							Case Else
								Return KeyboardEvent_Result.Processed

						End Select
					End If
				Next

				Return KeyboardEvent_Result.False
			End If
		End SyncLock
	End Function

	''' <summary>
	''' Same routing as Global_KeyDown, for key releases.
	''' </summary>
	Public Function Global_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) As KeyboardEvent_Result
		SyncLock ThreadLock

			If Enabled = False Then Return KeyboardEvent_Result.False

			If HasFocus Then
				If KeyboardBehavior = KeyboardBehavior_Enum.ChildControlsAlso Then
					For Each Ctrl As GFControlClass In ChildControls
						Ctrl.Global_KeyUp(Me, e)
					Next
				End If

				Return Handler_KeyUp(sender, e)
			Else
				For Each Ctrl As GFControlClass In ChildControls
					If Ctrl.Visible And Ctrl.Enabled Then
						Select Case Ctrl.Global_KeyUp(sender, e)
							Case KeyboardEvent_Result.False
								Continue For

							Case KeyboardEvent_Result.Processed_Allow_Parent_Processing
								Return Handler_KeyUp(Ctrl, e)

							Case Else
								Return KeyboardEvent_Result.Processed

						End Select
					End If
				Next

				Return KeyboardEvent_Result.False
			End If
		End SyncLock
	End Function


	Public Overridable Sub Handler_DoubleClick(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs)

	End Sub

	Public Overridable Sub Handler_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)

	End Sub

	Public Overridable Sub Handler_OffsetRectangle(ByVal addX As Integer, ByVal addY As Integer)

	End Sub

	Public Overridable Sub Handler_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)

	End Sub

	Public Overridable Sub Handler_PaintForeground(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)

	End Sub

	Public Overridable Function Handler_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) As KeyboardEvent_Result
		Return KeyboardEvent_Result.False
	End Function

	Public Overridable Function Handler_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) As KeyboardEvent_Result
		Return KeyboardEvent_Result.False
	End Function

	''' <summary>
	''' Higher values are drawn later and get mouse input first.
	''' </summary>
	Public zOrder As Integer

	''' <summary>
	''' A negative result means this control has the lower zOrder, so List.Sort orders ascending;
	''' for example, zOrder 2 compared with 5 gives -3.
	''' </summary>
	Public Function CompareTo(ByVal other As GFControlClass) As Integer Implements System.IComparable(Of GFControlClass).CompareTo
		Return (Me.zOrder - other.zOrder)
	End Function
End Class
