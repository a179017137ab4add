using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Globalization;

using Renvaren.Drawing;
using Renvaren.UIElements;

namespace Renvaren.UIElements
{
	#region Enums

	/// <summary>
	/// Determines what parts of the background image should be scaled when the image is resized.
	/// Flags can be combined.
	/// </summary>
	internal enum InternalBrushFlags : byte
	{
		/// <summary>
		/// The border parts of the image are scaled.
		/// </summary>
		BorderScaled		= 0x01,
		/// <summary>
		/// Image is not tiled when larger than brush area.
		/// </summary>
		RepeatScaled		= 0x02,
		/// <summary>
		/// Determines whether the brush owns the image.
		/// </summary>
		SharedImage			= 0x04,
		/// <summary>
		/// Determines whether the brush owns the shared object.
		/// </summary>
		SharedObject		= 0x08,
		/// <summary>
		/// Determines whether the brush sends the update notification after all the properties has been changed.
		/// </summary>
		NotSendNotifications = 0x10,
		ImageShared = SharedImage,
		ScaledSize = BorderScaled,
		ScaledProperties = RepeatScaled,
		IsLocked = NotSendNotifications,
		/// <summary>
		/// The border thickness is taken as it is, not scaled.
		/// </summary>
		FixedBorder = BorderScaled,
	}

	/// <summary>
	/// Internal state flags of an option item.
	/// </summary>
	[Flags]
	internal enum InternalOptionItemFlags : uint
	{
		/// <summary>
		/// Each value is a single bit stored in a ushort, so all flags must stay within 16 bits.
		/// </summary>
		None				= 0x0000,
		Disabled			= 0x0001,
		ShowIcon			= 0x0002,
		ShowHeader			= 0x0004,
		AutoSetLabel		= 0x0008,
		AutoSetText			= 0x0010,
		AutoBack			= 0x0020,
		ActiveRightControl	= 0x0040,
		EditMode			= 0x0080,
		RecalculateCtrl		= 0x0200,
		WrapText			= 0x0400,
		WrapLabel			= 0x0800,
		AutoHeight			= 0x1000,
		UserDefinedHeight	= 0x2000,
		HasButton			= 0x0100,
		AvailableControlToRecalculate = 0x4000,
		IsSelected			= 0x8000,
		Initialized			= 0x10000,
		Invalidated			= 0x20000,
		SelectedLayoutChanged = 0x40000,
		HasHeight			= UserDefinedHeight,
		FixedHeight			= UserDefinedHeight,
		RecalculateAutoSize	= AutoHeight,
		MustRecalcControl	= RecalculateCtrl,
		DisplayCheckBox		= HasButton,
	}

	/// <summary>
	/// Specifies how the element behaves when its container is resized.
	/// The values can be combined.
	/// </summary>
	public enum LayoutBehaviorRules
	{
		/// <summary>
		/// The element ignores resizing of its container.
		/// </summary>
		None		= 0x0000,
		/// <summary>
		/// The element is horizontally sizeable, vertically moveable.
		/// </summary>
		HorizontalSizeable		= 0x0001,
		/// <summary>
		/// The element is vertically sizeable, horizontally moveable.
		/// </summary>
		VerticalSizeable		= 0x0002,
		/// <summary>
		/// The element is sizeable.
		/// </summary>
		Sizeable				= 0x0003,
		/// <summary>
		/// The element is horizontally moveable.
		/// </summary>
		HorizontalMoveable		= 0x0004,
		/// <summary>
		/// The element is vertically moveable.
		/// </summary>
		VerticalMoveable		= 0x0008,
		/// <summary>
		/// The element is moveable.
		/// </summary>
		Moveable				= 0x000C,
		/// <summary>
		/// The element is moveable and sizeable.
		/// </summary>
		MoveableAndSizeable		= 0x000F,
		HSizeable = HorizontalSizeable,
		VSizeable = VerticalSizeable,
		SizeableHorizontal = HorizontalSizeable,
		SizeChangeable = Sizeable,
		Movable = Moveable,
		KeepPosition = 0x0010,
		SizeFixed = 0x0020,
		SizeIsProportional = 0x0040,
		RelativeSize = 0x0080,
	}
	#endregion
}
namespace Renvaren.UIElements {
	#region Enums
	/// <summary>
    /// Provides member values used as adornment icons.
	/// </summary>
    public enum AdornmentType
    {
        /// <summary>
        /// Adornment shaped like a right-pointing arrow.
        /// </summary>
        RightArrow = 0,
        /// <summary>
        /// Adornment shaped like an up-pointing arrow.
        /// </summary>
        UpArrow,
        /// <summary>
        /// Adornment shaped like a left-pointing arrow.
        /// </summary>
        LeftArrow,
        /// <summary>
        /// Adornment shaped like an down-pointing arrow.
        /// </summary>
        DownArrow,
        /// <summary>
        /// Adornment shaped like a plus sign (+).
        /// </summary>
        Plus,
        /// <summary>
        /// Adornment shaped like a minus (-) sign.
        /// </summary>
        Minus,
        /// <summary>
        /// Adornment as a text.
        /// </summary>
        Text,
        /// <summary>
        /// Adornment None.
        /// </summary>
        None,
    }
	/// <summary>
	/// Defines the visual effect of an animation.
	/// </summary>
	public enum AnimationEffect
	{
		/// <summary>
		/// No effect.
		/// </summary>
		None = 0,
		/// <summary>
		/// Content moves to the left.
		/// </summary>
		MoveLeft = 1,
		/// <summary>
		/// Content moves to the right.
		/// </summary>
		MoveRight = 2,
		/// <summary>
		/// Content moves up.
		/// </summary>
		MoveUp = 3,
		/// <summary>
		/// Content moves down.
		/// </summary>
		MoveDown = 4,
		/// <summary>
		/// Content is alpha blended.
		/// </summary>
		AlphaBlend = 5,
	}
	/// <summary>
	/// Defines constants that specify what style animation should use.
	/// </summary>
	/// <example>
	/// Currently, it is not recommended to combine <see cref="FromRightToLeft"/> with <see cref="FromRightToLeftToRight"/>.
	/// </example>
	public enum AnimationType
	{
		/// <summary>
		/// Element should be animated from right do left.
		/// </summary>
		FromRightToLeft = 0x0001,
		/// <summary>
		/// Element should be animated from left do right.
		/// </summary>
		FromLeftToRight = 0x0002,
		/// <summary>
		/// Element should be animated from right do left and back from left to right.
		/// </summary>
		FromRightToLeftToRight = 0x0004,
		/// <summary>
		/// Element should be animated from left do right and back from right to left.
		/// </summary>
		FromLeftToRightToLeft = 0x0008,
		/// <summary>
		/// Element should be animated from bottom to top.
		/// </summary>
		FromDownToUp = 0x0010,
		/// <summary>
		/// Element should be animated from top to bottom.
		/// </summary>
		FromUpToDown = 0x0020,
		/// <summary>
		/// Element should be animated from bottom to top and back from top to bottom.
		/// </summary>
		FromDownToUpToDown = 0x0040,
		/// <summary>
		/// Element should be animated from top to bottom and back from bottom to top.
		/// </summary>
		FromUpToDownToUp = 0x0080,
		FromTopToBottom = FromUpToDown,
		FromBottomToTop = FromDownToUp,
		BounceFromLeftToRight = FromLeftToRightToLeft,
		BounceFromRightToLeft = FromRightToLeftToRight,
		BounceFromTopToBottom = FromUpToDownToUp,
		BounceFromBottomToTop = FromDownToUpToDown,
	}

	/// <summary>
	/// Specifies how button should update its appearance (The first three values can be combined).
	/// </summary>
	[Flags]
	public enum AppearanceStyle
	{
		/// <summary>
		/// Does not change element's appearence, only raises the Click event when clicked.
		/// </summary>
		Custom				= 0,
		None				= Custom,
		/// <summary>
		/// Changes element's appearence so that it looks like three dimensional button.
		/// </summary>
		Default				= 0x0001,
		/// <summary>
		/// Changes element's appearence so that it shows false focus when pressed.
		/// </summary>
		Vista				= 0x0002,
		/// <summary>
		/// Changes element's appearence by slightly colorize the background.
		/// </summary>
		Colorized			= 0x0003,
		/// <summary>
		/// Changes element's appearence so that it shows settings specific to headers.
		/// </summary>
		ColorizedGradient	= 0x0004,
	}
    /// <summary>
	/// Specifies in which directions the scrolled content bounces.
    /// </summary>
    public enum BounceMode
    {
        /// <summary>
		/// None.
        /// </summary>
        None = 0,
        /// <summary>
		/// Bounce horizontally if a scroll operation can occur because the content size
		/// is greater than the scroll client area in the horizontally dimension. 
        /// </summary>
        Horizontal = 0x01,
        /// <summary>
		/// Bounce vertically if a scroll operation can occur because the content size is 
		/// greater than the scroll client area in the vertically dimension. 
        /// </summary>
        Vertical = 0x02,
		/// <summary>
		/// Bounce horizontally and vertically if a scroll operation can occur because the content size is 
		/// greater than the scroll client area in the horizontally and vertically dimension. 
		/// </summary>
		BothSides = 0x03,
        /// <summary>
		/// Bounce always horizontally.
        /// </summary>
        AlwaysHorizontal = 0x05,
        /// <summary>
		/// Bounce always vertically.
        /// </summary>
        AlwaysVertical = 0x0A,
        /// <summary>
		/// Bounce always horizontally and vertically.
        /// </summary>
        AlwaysBothSides = 0x0F,
        /// <summary>
		/// Bounce always horizontally and bounce vertically if a scroll operation can occur because the content size 
        /// is greater than the scroll client area in the vertically dimension.
        /// </summary>
        VerticalAndAlwaysHorizontal = 0x07,
        /// <summary>
		/// Bounce always vertically and bounce horizontally if a scroll operation can occur because the content size 
        /// is greater than the scroll client area in the horizontally dimension. 
        /// </summary>
        HorizontalAndAlwaysVertical = 0x0B
    }
    /// <summary>
	/// Defines brush properties.
    /// </summary>
    public enum BrushProperty
    {
        /// <summary>
		/// None.
        /// </summary>
        None = 0x00,
        /// <summary>
		/// Gets or sets the image that is displayed in the brush background. 
        /// </summary>
        Image = 0x01,
        /// <summary>
		/// Gets or sets the image layout used when drawing the background image of a brush.
        /// </summary>
        ImageLayout = 0x02,
        /// <summary>
		/// Gets or sets the background color.
        /// </summary>
        BackColor = 0x04,
        /// <summary>
		/// Reserved property.
        /// </summary>
        Border = 0x08,
        /// <summary>
		/// Reserved property.
        /// </summary>
        Gradiend = 0x10,
        /// <summary>
		/// Gets or sets the border color.
        /// </summary>
        BorderColor = 0x20,
        /// <summary>
		/// Gets or sets the border thickness in pixel.
        /// </summary>
        BorderThickness = 0x40,
        FillColor = BackColor | Gradiend,
        /// <summary>
		/// All properties.
        /// </summary>
        All = 0xFFFFFFF,
    }
	/// <summary>
	/// Used to define how button should respond to the press events.
	/// </summary>
	public enum ButtonMode
	{
		/// <summary>
		/// Specifies <see cref="UIButton"/> class behaviour.
		/// </summary>
		Default,
		/// <summary>
		/// Allows buttons to behave like segmented check boxes.
		/// </summary>
		SegmentedCheckBox,
		/// <summary>
		/// Allows buttons to behave like segmented radio buttons.
		/// </summary>
		SegmentedRadioButton
	}
	/// <summary>
	/// Defines the event action that raised <see cref="UIElement.ValueChanged"/> or <see cref="UIElement.SelectionChange"/> event.
	/// </summary>
	public enum ChangeAction
	{
		/// <summary>
		/// None.
		/// </summary>
		None		= 0x00,
		/// <summary>
		/// Mouse event changed the value or selection.
		/// </summary>
		Mouse		= 0x01,
		/// <summary>
		/// Keyboard event changed the value or selection.
		/// </summary>
		Key			= 0x02,
		/// <summary>
		/// Value was changed by an element owner.
		/// </summary>
		Return		= 0x82
	}

	/// <summary>
	/// Specifies the state of a UICheckBox.
	/// </summary>
	public enum CheckState
	{
		/// <summary>
		/// Box should be unchecked.
		/// </summary>
		Unchecked,
		/// <summary>
		/// Box should be checked.
		/// </summary>
		Checked,
		/// <summary>
		/// User specific state. Usualy draws some sign in the box.
		/// </summary>
		Indeterminate
	}
	/// <summary>
	/// Defines the closing actions buttons.
	/// </summary>
	public enum ColorFormClose
	{
		/// <summary>
		/// Close form after selection.
		/// </summary>
		CloseBySelection,
		/// <summary>
		/// Close form after selection and close button is pressed.
		/// </summary>
		CloseBySelectionAndCloseButton,
		/// <summary>
		/// Close form after selection and ok button is pressed.
		/// </summary>
		CloseByOKCancel
	}

	/// <summary>
	/// Used by <see cref="UIColorForm"/> to define the color picker mode.
	/// </summary>
	/// <see cref="UIColorForm.InitColorPicker"/>
    public enum ColorPickerMode
	{
		/// <summary>
		/// Simple set of basic colors.
		/// </summary>
		SimpleList,
		/// <summary>
		/// Colors divided into named color sets.
		/// </summary>
		ColorSets,
		/// <summary>
		/// User defined colors.
		/// </summary>
		UserDefined,	
	}
    /// <summary>
	/// Defines by which X or Y coordinate is location specified.
    /// </summary>
	public enum CoordinateSystem
	{
		/// <summary>
		/// Specifies screen coordinate system.
		/// </summary>
		Screen,
		/// <summary>
		/// Specifies coordinate that is based on element's container.
		/// </summary>
		Container,
		/// <summary>
		/// Specifies coordinate that is based on element's content.
		/// </summary>
		Content,
		/// <summary>
		/// Specifies element local coordinate.
		/// </summary>
		Element,
	}

	/// <summary>
	/// Specifies how buttons are shown in <see cref="Renvaren.UIElements.UIDateTimePicker"/> element.
	/// </summary>
	public enum DateTimeButtons
	{
		/// <summary>
		/// Default value. E.g. on PocketPC 2003 <see cref="Renvaren.UIElements.UIDateTimePicker"/> contols behaves as <see cref="DateTimeButtons.None"/> and on Windows CE it is <see cref="DateTimeButtons.Button_None"/>
		/// </summary>
		Default = -1,

		/// <summary>
		/// No buttons are displayed.
		/// </summary>
		None = 0,
		/// <summary>
		/// Display only <c>DONE</c> button.
		/// </summary>
		Button_None = 1,
		/// <summary>
		/// Display <c>OK</c> and <c>CANCEL</c> buttons (<c>DONE</c> and <c>CANCEL</c> on WM2003SE).
		/// </summary>
		Buttons_OKCancel = 2,
		/// <summary>
		/// Display <c>OK</c>, <c>TODAY</c> and <c>CANCEL</c> buttons (<c>DONE</c>, <c>TODAY</c> and <c>CANCEL</c> buttons on WM2003SE).
		/// </summary>
		Buttons_OKTodayCancel = 3,
		/// <summary>
		/// Display <c>NONE</c> and <c>TODAY</c> buttons.
		/// </summary>
		Buttons_NoneToday = 4
	}

	/// <summary>
	/// Specifies how title area is shown in <see cref="Renvaren.UIElements.UIDateTimePicker"/> element.
	/// </summary>
	public enum DateTimeTitleMode
	{
		/// <summary>
		/// Default title mode.
		/// </summary>
		Default = -1,
		/// <summary>
		/// No title bar is displayed.
		/// </summary>
		None = 0,
		/// <summary>
		/// Current date is displayed in title bar (e.g. <c>17/11/2009</c>).
		/// </summary>
		CurrentDate = 1,
		/// <summary>
		/// Current time is displayed in title bar (e.g. <c>12:30</c>).
		/// </summary>
		CurrentTime = 2,
		/// <summary>
		/// Day name is displayed in title bar (e.g. <c>Tuesday</c>).
		/// </summary>
		DayName = 3,
		/// <summary>
		/// <see cref="Renvaren.UIElements.UIDateTimePicker.Title"/> <c>property is used</c>.
		/// </summary>
		Custom = 4
	}

	/// <summary>
	/// Defines what value the user choose.
	/// </summary>
	public enum DateTimeValueType 
	{
		/// <summary>
		/// No value chosen.
		/// </summary>
		None = 0,
		/// <summary>
		/// Year value should be chosen.
		/// </summary>
		Year = 1,
		/// <summary>
		/// Month value should be chosen.
		/// </summary>
		Month = 2,
		/// <summary>
		/// Day value should be chosen.
		/// </summary>
		Day = 3,
		/// <summary>
		/// Month and day value should be chosen.
		/// </summary>
		MonthDay = 4,
		/// <summary>
		/// Hour value should be chosen.
		/// </summary>
		Hour = 5,
		/// <summary>
		/// Minut value should be chosen.
		/// </summary>
		Minute = 6,
		/// <summary>
		/// Second value should be chosen.
		/// </summary>
		Second = 7,
		/// <summary>
		///			AM / PM value should be chosen.
		/// </summary>
		AMPM = 8
	}

	/// <summary>
    /// Specifies drop down alignment.
	/// </summary>
	public enum DropDownAlign
	{
		/// <summary>
		/// Align to the left.
		/// </summary>
		Left,
		/// <summary>
		/// Align to the right.
		/// </summary>
		Right,
		/// <summary>
		/// Align to the top.
		/// </summary>
		Top,
		/// <summary>
		/// Align to the bottom.
		/// </summary>
		Bottom,
		/// <summary>
		/// Align to the center.
		/// </summary>
		Center,
		/// <summary>
		/// Align on parent center.
		/// </summary>
		ParentCenter
	}

	/// <summary>
	/// Specifies drop down position.
	/// </summary>
	public enum DropDownPosition
	{
		/// <summary>
		/// Default position. If it does not fit the screen, repositions to completly fit to the screen.
		/// </summary>
		Auto,
		/// <summary>
		/// Left position.
		/// </summary>
		Left,	
		/// <summary>
		/// Right position.
		/// </summary>
		Right,	
		/// <summary>
		/// Top position.
		/// </summary>
		Top,	
		/// <summary>
		/// Bottom position.
		/// </summary>
		Bottom
	}

	/// <summary>
	/// Specifies the element's action that was done (e.g. Click).
	/// </summary>
	public enum ElementAction
	{
		/// <summary>
		/// Click event was successful.
		/// </summary>
		Click = 1, 
		/// <summary>
		/// Mouse was dragged.
		/// </summary>
		MouseDrag, 
		/// <summary>
		/// Key was down.
		/// </summary>
		KeyDown, 
		/// <summary>
		/// Key was pressed.
		/// </summary>
		KeyPress, 
		/// <summary>
		/// Key was up.
		/// </summary>
		KeyUp,
	}

	/// <summary>
	/// Represents a method that handles the completion of an element binding.
	/// </summary>
	public delegate void ElementBindingCompleteEventHandler(object sender, ElementBindingCompleteEventArgs e);
	#endregion

	#region UIElement
	/// <summary>
	/// UIElement flags - internal use
	/// </summary>
	[Flags]
	internal enum ElementInternalFlags : uint
	{
		/// <summary>
		/// Each flag is a single bit stored in a uint. The composite values further down are masks
		/// built from these bits.
		/// </summary>
		Visible					= 0x00000001,
		Disabled				= 0x00000002,
		Pressed					= 0x00000004,
		AutoCheck				= 0x00000008,
		Indeterminate			= 0x00000010,
		IsFocusable				= 0x00000020,
		Template				= 0x00000040,
		ClipContent				= 0x00000080,
		/// <summary>
		/// Content bounds are based on children. Changed by IsRearranging. Set in Panels and their inhererted classes.
		/// Element's container should be relayouted when child's layout changes.
		/// </summary>
		RearrangeOnChildLayoutChanged		= 0x00000100,
		RedrawSuspended			= 0x00000200,
		TransparentMouse		= 0x00000400,
		AutoSizeMode			= 0x00000800,
		LayoutUpdated			= 0x00001000,
		/// <summary>
		/// Avoids rearrangment during resize. Resize is executed after rearrange. 
		/// </summary>
		LockOnResized			= 0x00002000,
		/// <summary>
		/// Determines whether an element should resize with RecalculateBounds in spite of SetFlags rules.
		/// </summary>
		HideInPanel				= 0x00004000,
		StyleInitialized		= 0x00008000,
		SaveBackground			= 0x00010000,
		/// <summary>
		/// Performs Rearrange on SuspendRedraw = false, when RearrangeOnChildLayoutChanged is set.
		/// </summary>
		RearrangePanel			= 0x00020000,
		IsRearranging			= 0x00040000,
		/// <summary>
		/// Used to recalculate bounds when moved completely out of the visible part (no part of the element is visible since now).
		/// </summary>
		RecalculateBounds		= 0x00080000,
		StyleApplying			= 0x00100000,
		IsScrolling				= 0x00200000,
		/// <summary>
		/// Indicates if animation is taking place or not
		/// </summary>		
		IsAnimating				= 0x00400000,
		/// <summary>
		/// Absolute Layout. If element located inside another element, then it calculates x and y coordinates
		/// from parent's parent coordinates.
		/// </summary>
		AbsoluteBounds			= 0x00800000,
		ClipRoundedBounds		= 0x01000000,
		ValidAutoSize			= 0x02000000,
		ParentDisabled			= 0x04000000,
		ParentHidden			= 0x08000000,
		CanInvalidateTemplate	= 0x10000000,
		DoNotOptimizePadding	= 0x20000000,
		/// <summary>
		/// Drawn as disabled when the element or any parent is disabled. Test with a nonzero AND
		/// rather than equality.
		/// </summary>
		DisabledDraw			=	ParentDisabled | Disabled,
		/// <summary>
		/// The element is effectively hidden when it is not Visible, hidden in a panel, or under a
		/// hidden parent. All three bits have to be checked together.
		/// </summary>
		VisibilityMask			=	ParentHidden | HideInPanel | Visible,
		/// <summary>
		/// This is the highest bit in use. 0x80000000 is the only bit still free in the uint.
		/// </summary>
		IsTabStop				= 0x40000000
	}

	internal enum ElementState
	{
		Normal,
		Pressed,
		Disabled,
		Focused,
		Count
	}
	#endregion
}
namespace Renvaren.UIElements
{
	#region Enums
	/// <summary>
	/// Defines initial dialog button's type.
	/// </summary>
	public enum FormButtonsType
	{
		/// <summary>
		/// OK button.
		/// </summary>
		ButtonOK = 0,
		/// <summary>
		/// Cancel button.
		/// </summary>
		ButtonCancel = 1,
		/// <summary>
		/// Custom button. Initial use is <c>Open</c> button in <see cref="UIOpenFileDialog"/> and <see cref="UISaveFileDialog"/> dialogs.
		/// </summary>
		ButtonCustom1 = 2,
		/// <summary>
		/// Custom button. Initial use is <c>Root</c> direcory button in <see cref="UIOpenFileDialog"/> and <see cref="UISaveFileDialog"/> dialogs.
		/// </summary>
		ButtonCustom2 = 3,
		ButtonNone = 4,
	}

    /// <summary>
    /// Determines form location type.
    /// </summary>
    public enum FormLocationType
    {
        /// <summary>
        /// Default behaviour.
        /// </summary>
        Default,
        /// <summary>
        /// Determines if form should resize when location is set.
        /// </summary>
        FitFormToParentsArea,
        /// <summary>
        /// Determines if form should resize when location is set.
        /// </summary>
        FitFormToOptionViewArea,
        FitFormToAvailableArea = FitFormToOptionViewArea
    }

	#endregion
	#region FormButtonPressedHandler

	/// <summary>
	/// Represents a method that will handle the <see cref="UIBaseForm.ButtonPressed"/> event of a <see cref="UIBaseForm"/> element. 
	/// </summary>
	public delegate void FormButtonPressedHandler(object sender, FormButtonPressedEventArgs e);
	#endregion
}
namespace Renvaren.UIElements
{
	/// <summary>
	/// Defines gesture scroll direction.
	/// </summary>
	public enum GestureDirection
	{
		/// <summary>
		/// Undefined direction.
		/// </summary>
		None,
		/// <summary>
		/// Horizontal scroll.
		/// </summary>
		HorizontalTouch,
		/// <summary>
		/// Vertical scroll.
		/// </summary>
		VerticalTouch,
		/// <summary>
		/// Scrolling in any direction.
		/// </summary>
		TouchMove
	}

	/// <summary>
    /// Specifies flags that skip element while searching with GetElementAtPoint.
	/// </summary>
	public enum GetElementAtPointSkip
	{
		/// <summary>
		/// No skipping.
		/// </summary>
		None,
		/// <summary>
		/// Skip invisible elements.
		/// </summary>
		Invisible,
		/// <summary>
		/// Skip disabled elements.
		/// </summary>
		Disabled,
		/// <summary>
		/// Skip transparent elements (mouse testing transparency).
		/// </summary>
		Transparent
	}
	/// <summary>
	/// Specifies the value type of the <see cref="GridLine"/> struct and defines how the line is positioned.
	/// </summary>
	public enum GridLineValueType
	{
		/// <summary>
		/// Value (GridLine) is calculated in relative percent units (positioned to the left edge (vertical), or the top edge (horizontal)).
		/// </summary>
		Percentage,
		Relative = Percentage,
		/// <summary>
		/// Value is calculated in absolute pixel units. If the value is minus, it is calculated in positive pixel units (positioned to the right edge (vertical), or the bottom edge (horizontal)).
		/// </summary>
		Absolute
	}
	#region Enums

	/// <summary>
	/// Specifies the horizontal alignment of items inside <see cref="UIElement"/> rectangle.
	/// </summary>
	public enum HAlignment
	{
		/// <summary>
		/// Aligns a <see cref="UIElement"/> items with the left edge.
		/// </summary>
		Left,
		/// <summary>
		/// Centers a <see cref="UIElement"/> items in the middle of the rectangle.
		/// </summary>
		Center,
		/// <summary>
		/// Aligns a <see cref="UIElement"/> items with the right edge.
		/// </summary>
		Right,
		/// <summary>
		/// Stretches a <see cref="UIElement"/> inside the rectangle.
		/// </summary>
		Stretch,
	}
	#endregion
}
namespace Renvaren.UIElements
{
	#region IBindableElement
	/// <summary>
	/// Declares members that must exist in all UIElements that support data binding.
	/// </summary>
	public interface IBindableElement : IComponent, IDisposable
	{
		/// <summary>
		/// Specifies the BindingContext that is used to manage a list of bound elements.
		/// </summary>
		System.Windows.Forms.BindingContext BindingContext {get; set;}
		/// <summary>
		///  Collection of the data bindings of the element.
		/// </summary>
		ElementBindingsCollection DataBindings {get;}
	}
	#endregion
}
namespace Renvaren.UIElements
{
	/// <summary>
	/// Declares members that must exist in all UIElements that can be used as DropDown for date and time selection.
	/// </summary>
	public interface IDateTimeElement
	{
		/// <summary>
		/// Gets or sets a custom date/time format string.
		/// </summary>
		string CustomFormat {get; set;}

		/// <summary>
		/// Gets or sets the time assigned to the control.
		/// Set to <see cref="DateTime.Now"/> to initialize with current time.
		/// </summary>
		DateTime Value {get; set;}

		/// <summary>
		/// Gets or sets the format of the date and time displayed in the control.
		/// </summary>
		System.Windows.Forms.DateTimePickerFormat Format {get; set;}

		/// <summary>
		/// Gets or sets the culture specific date and time format information.
		/// </summary>
		System.Globalization.DateTimeFormatInfo DateTimeFormatInfo {get; set;}

		/// <summary>
		/// Occurs when the <see cref="Value"/> property changes.
		/// </summary>
		event EventHandler ValueChanged;
	}
	#region IDrawText
    internal interface IDrawText
    {
        void DrawText(SolidBrush brush, string text, Rectangle rect);
    }
	#endregion
}
namespace Renvaren.UIElements
{
	#region IElementBindingValueConverter
	/// <summary>
	/// Represents a method that converts a value from the bindings.
	/// </summary>
	public interface IElementBindingValueConverter
	{
		/// <summary>
		/// Formats the value from the data source into the element's data type.
		/// </summary>
		object Format(object value, Type targetType, object parameter, CultureInfo culture);
		/// <summary>
		/// Converts the element's data type into the data source's type.
		/// </summary>
		object Parse(object value, Type targetType, object parameter, CultureInfo culture);
	}
	#endregion
}
namespace Renvaren.UIElements
{
	#region IImagePrimitives
	internal interface IImagePrimitives
	{
		Graphics Graphics {get;}
		void DrawImage(Image img, Rectangle destRect, Rectangle srcRect);
	}

	#endregion
	#region Enums
	/// <summary>
	/// Specifies the size mode of the image in <see cref="UIControl"/> element.
	/// </summary>
    public enum ImageLayout
    {
        /// <summary>
        /// The image is displayed in the upper-left corner.
        /// </summary>
        None,
        /// <summary>
        /// The image is tilled (repeated) to cover the background of the brush area.
        /// </summary>
        Tile,
        /// <summary>
        /// The image is centered in the background of the brush area.
        /// </summary>
        Center,
        /// <summary>
        /// The image is stretched to fit the background area of the brush.
        /// </summary>
        Stretch,
        /// <summary>
        /// The image is stretched to fit the background area of the brush, preserving its size ratio.
        /// </summary>
        Fit = 5,
        /// <summary>
        /// The image fills the background area of the brush. Some parts of the image can be cropped.
        /// </summary>
        Fill = 6,
    }
    /// <summary>
    /// Specifies size mode of the image.
    /// </summary>
    public enum ImageSizeMode
    {
        /// <summary>
        /// The image is displayed in original size.
        /// </summary>
        Normal,
        Default = Normal,
        /// <summary>
        /// The image is mentioned in left over area.
        /// </summary>
        StretchImage,
        /// <summary>
        /// The image is displayed in original size and changes its position based on container.
        /// </summary>
        AutoSize,
        /// <summary>
        /// The image is displayed in cente of container.
        /// </summary>
        CenterImage,
		/// <summary>
		/// The image is streches to fit in the <see cref="UIElement.ImageSize"/> rectangle, preserving its aspect ratio.
		/// </summary>
		Zoom,
    }
    /// <summary>
    /// Specifies a type of object that contains the source image.
    /// </summary>
    public enum ImageSourceType
    {
        /// <summary>
		/// The image is from memory.
        /// </summary>
        Image = 0,
        /// <summary>
		/// The image is a stream.
        /// </summary>
        Stream,
        /// <summary>
		/// The image is taken as an array of bytes.
        /// </summary>
        ByteArray,
        /// <summary>
		/// The image is from a file.
        /// </summary>
        FilePath,
        /// <summary>
		/// The image is taken ass Base64 encoded string.
        /// </summary>
        Base64
    }
    #endregion
}
namespace Renvaren.UIElements
{
    #region Enums
    /// <summary>
    /// Internal mouse state flags.
    /// </summary>
    internal enum MouseFlags
    {
        None				= 0x0000,
        /// <summary>
        /// TouchMove is the union of the horizontal and vertical move bits. An AND with it detects
        /// movement in either direction.
        /// </summary>
        HorizontalTouchMove	= 0x0002,
        VerticalTouchMove	= 0x0004,
        TouchMove			= 0x0006,
        UpEventCanceled		= 0x0080,
        ClickCanceled		= 0x0100,
    }
    /// <summary>
    /// Specifies how items are positioned during navigation.
    /// </summary>
    public enum NavigationMode
    {
        /// <summary>
        /// Default navigation.
        /// </summary>
        Default = 0,
        /// <summary>
        /// One item is centered.
        /// </summary>
        CenteredOneItem = 1,
        /// <summary>
        /// Three items are centered.
        /// </summary>
        CenteredThreeItems = 2,
        /// <summary>
        /// Items are centered.
        /// </summary>
        CenteredItems = 3,
        List = 4,
    }
    /// <summary>
	/// Specifies how the label and the text of an option item are arranged.
    /// </summary>
    public enum OptionLabelType : byte
    {
        /// <summary>
        /// Default arrangement.
        /// </summary>
        Default = 0,
        Unspecified = Default,
        /// <summary>
        /// Only the text is shown.
        /// </summary>
        OnlyText,
        /// <summary>
        /// The label and the text are shown.
        /// </summary>
        LabelAndText,
        /// <summary>
        /// The label is shown under the text.
        /// </summary>
        LabelUnderText,
        /// <summary>
        /// The text is on the left and the label on the right.
        /// </summary>
        LeftTextAndRightLabel,
        /// <summary>
        /// The label is on the left and the text on the right.
        /// </summary>
        LeftLabelAndRightText,
        /// <summary>
        /// The text is shown under the label.
        /// </summary>
        TextUnderLabel
    }
    /// <summary>
	/// Specifies the bar style of the <see cref="ProgressBarElement"/>.
    /// </summary>
    public enum ProgressBarBarStyle
    {
        /// <summary>
		/// The blocks style.
        /// </summary>
        Blocks = 0,
        /// <summary>
        /// The continous blocks style.
        /// </summary>
        ContinuousBlocks,
        /// <summary>
        /// The continuous style.
        /// </summary>
        Continuous,
        /// <summary>
        /// The marquee blocks style.
        /// </summary>
        MarqueeBlocks,
        /// <summary>
        /// The marquee continuous style.
        /// </summary>
        MarqueeContinuous
    }
    /// <summary>
	/// Specifies the marquee style of the <see cref="ProgressBarElement"/>.
    /// </summary>
    public enum ProgressBarMarqueeStyle
    {
        /// <summary>
		/// The move style.
        /// </summary>
        Move = 0,
        /// <summary>
        /// The move inside style.
        /// </summary>
        MoveInside,
        /// <summary>
        /// The bounce style.
        /// </summary>
        Bounce,
        /// <summary>
        /// The bounce inside style.
        /// </summary>
        BounceInside
    }
    #endregion
}
namespace Renvaren.UIElements
{
	/// <summary>
	/// Specifies scroll bounce mode.
	/// </summary>
	public enum ScrollBounceMode
	{
		/// <summary>
		/// No bounce.
		/// </summary>
		None,
		/// <summary>
		/// Vertical allowed.
		/// </summary>
		Vertical,
		/// <summary>
		/// Horizontal allowed.
		/// </summary>
		Horizontal,
		/// <summary>
		/// Both allowed.
		/// </summary>
		Both
	}


	/// <summary>
	/// Defines scroll direction.
	/// </summary>
	public enum ScrollDirection
	{
		/// <summary>
		/// None.
		/// </summary>
		None, 
		/// <summary>
		/// Vertical.
		/// </summary>
		Vertical, 
		/// <summary>
		/// Horizontal.
		/// </summary>
		Horizontal, 
		/// <summary>
		/// Both directions.
		/// </summary>
		Both,
		/// <summary>
		/// Both directions with only one scroller
		/// </summary>
		BothSingle = 7,
	}
    /// <summary>
    /// Specifies the scroll snap mode of a <see cref="ScrollablePanel"/>.
    /// </summary>
    public enum ScrollSnapMode
    {
        /// <summary>
        /// The scroll snap is disabled.
        /// </summary>
        None,
        /// <summary>
        /// The scroll snapping is mode based on a virtual grid. Internally grid size is calculated from *ScrollCellSize* propery.
        /// </summary>
        SnapToGrid,
        /// <summary>
        /// The scroll snapping is mode based on size of element's ClientSize defined by adjoining grids.
        /// </summary>
        SnapToPage,
    }
    /// <summary>
    /// Specifies the scroll type getting information from scrolling event for example from <see cref="ElementEndScrollEventHandler"/>.
    /// </summary>
    public enum ScrollType
    {
        /// <summary>
        /// None type.
        /// </summary>
        None = 0,
        /// <summary>
        /// Start type.
        /// </summary>
        Start = 0x0001,
        /// <summary>
        /// Scroll type.
        /// </summary>
        Scroll = 0x0002,
        /// <summary>
        /// End type.
        /// </summary>
        End = 0x0004,
        EndNoMomentum = End,
        Land = End,
    }
}
namespace Renvaren.UIElements
{
    /// <summary>
    /// Declares internal flags that determines scroll behaviour after changing virtual surface bounds.
    /// FitColumnsToView, FitRowsToView and AutoResizeCell are mutural exclusive.
    /// </summary>
    internal enum ScrollViewFlags
    {
        /// <summary>
        /// The first three flags are mutually exclusive. At most one of them should be set at a
        /// time.
        /// </summary>
        FitColumnsToView	= 0x0001,
        FitRowsToView		= 0x0002,
        AutoResizeCell		= 0x0004,
        /// <summary>
        /// Algins a cell width a view width. Used in <see cref="FitColumnsToView"/> and <see cref="AutoResizeCell"/> modes.
        /// </summary>
        AlignCellWidth		= 0x0008,
        SelectionNtfLocked		= 0x0010,
        LoopScrollEnabled		= 0x0020,
        PanoramaView		= 0x0080,
        DrawScrollers			= 0x0100,
        AutoHideScrollers	= 0x0200,
        HasScrollers		= 0x0400,
        EnableScroll		= 0x0800,
        SpinningMode		= 0x1000,
        IgnoreClick			= 0x2000,
        USteps				= 0x4000,
        Friction			= 0x8000,
        NoFocusableChildren	= 0x10000,
        /// <summary>
        /// Uses a high bit well apart from the low behaviour flags.
        /// </summary>
        RecalculateDocument	= 0x10000000,
    }
}
