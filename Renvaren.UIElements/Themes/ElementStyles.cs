/*
 * Delegates that read and write a value on a given component, and a contract for elements that
 * carry a style name and report when it changes. Also internal enums for style flags, check box
 * states and resource image names.
 */
using Renvaren.Drawing;
using System;

namespace Renvaren.UIElements.Themes
{
	public delegate object GetValueHandler(object component);
	public delegate void SetValueHandler(object component, object value);

	public interface IStyleElement
	{
		string StyleName { get; set; }
		event EventHandler StyleNameChanged;
	}
	 

	[Flags]
	internal enum InternalStyleFlags : byte
	{
		Empty = 0,
		HasUnknownStyles = 1,
		/// <summary>
		/// SomeUnknownProperty and UnknownProperties are aliases of HasUnknownStyles, so all three
		/// name bit 1.
		/// </summary>
		SomeUnknownProperty = HasUnknownStyles,
		UnknownProperties = HasUnknownStyles,
	}

	 
	internal enum CheckBoxType { Checked, Unchecked, Disabled, Indeterminated, Count }
	 
	internal enum ResourceImagesName
	{
		RollerBkgnd, RollerGlass, ArrowRight,
		CheckBoxOn, CheckBoxOff, CheckBoxDisabled, CheckBoxIndeterminated,
		RadioBoxOn, RadioBoxOff, RadioBoxDisabled,
		SwitchOn, SwitchOff,
		/// <summary>
		/// Count is 12, the number of images listed before it, and Last equals Count, so it names
		/// no image.
		/// </summary>
		Count,
		Last = Count
	}
	 
}
