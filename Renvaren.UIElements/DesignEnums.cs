/*
 * Choices for placing an image against text, and for when a text box's button is visible.
 */
namespace Renvaren.UIElements
{
	public enum TextImageRelation { Overlay, ImageBeforeText, TextBeforeImage, ImageAboveText, TextAboveImage }

	public enum UITextBoxButtonVisibleMode { Never, WhileEditing, UnlessEditing, Always };
}
