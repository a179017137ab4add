/*
 * Holds four separate UI pieces. UIImage loads a picture from several kinds of source and paints
 * it under one of several sizing modes. Its _DisposeImage flag, shared between the Image and
 * ImageSource setters, records whether the element owns, and must free, the current bitmap.
 * UIGridView works out its row and column counts from the cell size and the item count, and
 * OptionSectionCollection keeps each section's owner link and notifies the owning view.
 * UIDateTimeForm wraps a roller: it keeps a committed m_value, pushes it into the roller on init,
 * on show and on Value set, and reads it back on selection, OK, Today or an outside click.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Globalization;
using System.IO;
using System.Windows.Forms;

namespace Renvaren.UIElements
{
	public class UIImage : UIControl
	{
		/// <summary>
		/// True only when this element built _Image itself (from a stream, bytes or a file in the
		/// ImageSource setter), so Dispose and later replacements free it; images assigned from
		/// outside are never disposed here.
		/// </summary>
		private bool _DisposeImage = false;
		private Image _Image = null;
		private Image _DefaultImage = null;
		private ImageSourceType _ImageSourceType = ImageSourceType.Image;
		/// <summary>
		/// Keeps the last ImageSource value without keeping it alive; the getter returns null once
		/// it has been collected.
		/// </summary>
		private WeakReference _ImageSource = null;
		private ImageSizeMode _sizeMode = ImageSizeMode.CenterImage;

		public UIImage()
		{
			SetFlags(ElementInternalFlags.TransparentMouse, ElementInternalFlags.IsFocusable | ElementInternalFlags.TransparentMouse);
		}

		protected override void Dispose(bool disposing)
		{
			// The owned image is freed only on managed disposal, but the references are dropped on
			// both paths.
			if (disposing)
			{
				if (_Image != null && _DisposeImage)
					_Image.Dispose();
			}

			_Image = null;
			_ImageSource = null;

			base.Dispose(disposing);
		}

		[Category("Appearance")]
		public ImageSizeMode ImageSizeMode
		{
			get
			{
				return _sizeMode;
			}
			set
			{
				if (_sizeMode != value)
				{
					_sizeMode = value;
					// Picking AutoSize mode turns AutoSize on and any other mode turns it off;
					// OnAutoSizeChanged keeps the reverse direction in step.
					ResetAutoSizeValue();
					AutoSize = _sizeMode == ImageSizeMode.AutoSize;
					Invalidate();
				}
			}
		}

		[Category("Appearance"), Bindable(true)]
		public Image Image
		{
			get
			{
				return _Image;
			}
			set
			{
				// The old image is disposed only when it is owned and is actually being replaced;
				// ownership is then cleared, which is why the ImageSource setter sets
				// _DisposeImage only after assigning Image.
				if (_Image != value)
				{
					if (_Image != null && _DisposeImage)
						_Image.Dispose();
					_DisposeImage = false;
				}
				_Image = value;
				// DesiredSize follows the image size, so the cached auto-size value must be
				// recomputed.
				if (AutoSize)
					ResetAutoSizeValue();
				Invalidate();
			}
		}

		/// <summary>
		/// Serialization/reset pair; ResetImage goes through the setter so an owned image is
		/// disposed.
		/// </summary>
		protected virtual bool ShouldSerializeImage()
		{
			return (Image != null);
		}
		public virtual void ResetImage()
		{
			Image = null;
		}

		[Category("Appearance")]
		public Image DefaultImage
		{
			get
			{
				return _DefaultImage;
			}
			set
			{
				_DefaultImage = value;
				// DefaultImage is drawn only while _Image is missing or has zero width, so only
				// then does the change need a repaint.
				if (_Image == null || _Image.Width == 0)
					Invalidate();
			}
		}

		protected virtual bool ShouldSerializeDefaultImage()
		{
			return (DefaultImage != null);
		}
		public virtual void ResetDefaultImage()
		{
			DefaultImage = null;
		}

		/// <summary>
		/// Must be set before ImageSource, because the setter reads the value according to it;
		/// changing it later does not reinterpret the stored source.
		/// </summary>
		public ImageSourceType ImageSourceType
		{
			get
			{
				return _ImageSourceType;
			}
			set
			{
				_ImageSourceType = value;
			}
		}

		public Object ImageSource
		{
			get
			{
				if (_ImageSource == null || _ImageSource.IsAlive == false)
					return null;

				return _ImageSource.Target;
			}
			set
			{
				// An owned image is freed first. Assigning null stops after that, so a borrowed
				// image stays on screen.
				if (_Image != null && _DisposeImage)
				{
					_Image.Dispose();
					_Image = null;
				}
				_ImageSource = null;

				Object inputSource = value;
				if (inputSource != null)
				{
					_ImageSource = new WeakReference(inputSource);

					// The cases chain with goto case: Base64 text decodes to bytes, the bytes are
					// wrapped in a MemoryStream, and the stream becomes an owned Bitmap. For
					// example, a Base64 string runs through all three steps.
					switch (_ImageSourceType)
					{
						case ImageSourceType.Image:
							// A non-Image value breaks out of the switch into the type-mismatch
							// exception.
							if (inputSource is Image)
							{
								_DisposeImage = false;
								Image = (Image)inputSource;
								return;
							}
							break;
						case ImageSourceType.Base64:
							try
							{
								if (inputSource is String)
								{
									String source = (String)inputSource;
									// An empty string or array returns with the weak reference
									// kept but no new image loaded.
									if (source == String.Empty) return;
									inputSource = System.Convert.FromBase64String(source);
								}
								else if (inputSource is Char[])
								{
									Char[] source = (Char[])inputSource;
									if (source.Length == 0) return;
									inputSource = System.Convert.FromBase64CharArray(source, 0, source.Length);
								}
								else
								{
									goto _throwException;
								}
							}
							catch (System.FormatException)
							{
								// A decoding failure is rethrown with a message naming the Base64
								// mode.
								throw new FormatException(
									"ImageSourceType is set to ImageSourceType.Base64 and the value is not in base 64 format.");
							}
							goto case ImageSourceType.ByteArray;
						case ImageSourceType.ByteArray:

							if (inputSource is Byte[])
							{
								Byte[] source = (Byte[])inputSource;
								if (source.Length == 0) return;
								// A Bitmap made from a stream needs that stream open for the
								// bitmap's lifetime, so the MemoryStream is not disposed here.
								inputSource = new MemoryStream(source);
							}
							else
							{
								goto _throwException;
							}
							goto case ImageSourceType.Stream;
						case ImageSourceType.Stream:
							if (inputSource is System.IO.Stream)
							{
								Image = new Bitmap((Stream)inputSource);
								// Set after assigning Image, because the Image setter clears the
								// flag whenever the image changes.
								_DisposeImage = true;
								return;
							}
							break;
						// An existing file gives an owned Bitmap. A missing file shows
						// DefaultImage without owning it, an empty string changes nothing, and a
						// non-string throws.
						case ImageSourceType.FilePath:
							if (inputSource is String)
							{
								String source = (String)inputSource;
								if (source != String.Empty)
								{
									if (File.Exists(source))
									{
										Image = new Bitmap(source);
										_DisposeImage = true;
									}
									else
									{
										_DisposeImage = false;
										Image = DefaultImage;
									}
									return;
								}
							}
							else
							{
								goto _throwException;
							}
							return;
						default:
							goto _throwException;
					}
				// The message reports the type of the original value, not of any decoded
				// intermediate.
				_throwException:
					throw new System.ArgumentException(
						String.Format("Specified object type {0} does not correspond to current ImageSourceType which is {1}",
						(value != null ? value.GetType().FullName : "(null)"), _ImageSourceType));
				}
			}
		}

		protected override void OnPaint(UIPaintEventArgs e, Rectangle rect)
		{
			Image img = _Image;
			Size valid_size = rect.Size;
			// Nothing is drawn into an empty or negative area.
			if ((valid_size.Width <= 0) || (valid_size.Height <= 0))
				return;
			if (img == null || img.Width == 0)
				img = _DefaultImage;
			if (img != null && img.Width > 0)
			{
				Size img_size = img.Size;


				// Draws at natural size from the top-left, cropped to rect; source and destination
				// sizes match, so nothing is scaled.
				if (_sizeMode == ImageSizeMode.Default || _sizeMode == ImageSizeMode.AutoSize)
				{
					if (img_size.Width > valid_size.Width) img_size.Width = valid_size.Width;
					if (img_size.Height > valid_size.Height) img_size.Height = valid_size.Height;
					Renvaren.Drawing.GraphicsEx.DrawImageEx(e.Graphics, img, new Rectangle(rect.X, rect.Y, img_size.Width, img_size.Height), new Rectangle(0, 0, img_size.Width, img_size.Height));
					return;
				}
				else if (_sizeMode == ImageSizeMode.CenterImage)
				{
					// Each axis is handled on its own: a larger image is cropped evenly on both
					// sides through the source offset, and a smaller one is centred through the
					// destination offset. For example, a 300-wide image in a 100-wide rect shows
					// source x 100..199, and a 60-wide image is shifted right by 20.
					Point srcLoc = Point.Empty;
					Point destLoc = rect.Location;
					if (img_size.Width > valid_size.Width)
					{
						srcLoc.X = (img_size.Width - valid_size.Width) / 2;
						img_size.Width = valid_size.Width;
					}
					else
					{
						destLoc.X += (valid_size.Width - img_size.Width) / 2;
					}
					if (img_size.Height > valid_size.Height)
					{
						srcLoc.Y = (img_size.Height - valid_size.Height) / 2;
						img_size.Height = valid_size.Height;
					}
					else
					{
						destLoc.Y += (valid_size.Height - img_size.Height) / 2;
					}
					Renvaren.Drawing.GraphicsEx.DrawImageEx(e.Graphics, img, new Rectangle(destLoc.X, destLoc.Y, img_size.Width, img_size.Height), new Rectangle(srcLoc.X, srcLoc.Y, img_size.Width, img_size.Height));
					return;
				}
				else if (_sizeMode == ImageSizeMode.StretchImage)
				{
					// Scales the whole image to fill rect, without keeping the aspect ratio.
					Renvaren.Drawing.GraphicsEx.DrawImageEx(e.Graphics, img, rect, new Rectangle(0, 0, img_size.Width, img_size.Height));
				}
				else
				{
					// The smaller of the two ratios scales both axes, keeping the aspect ratio,
					// anchored at rect's top-left. For example, rect 200x100 with image 400x400
					// gives ratios 0.5 and 0.25, so the image is drawn 100x100.
					float ratio_width = ((float)valid_size.Width) / img_size.Width;
					float ratio_height = ((float)valid_size.Height) / img_size.Height;
					if (ratio_width > ratio_height) ratio_width = ratio_height;
					Renvaren.Drawing.GraphicsEx.DrawImageEx(e.Graphics, img,
						new Rectangle(rect.Left, rect.Top, (int)(ratio_width * img_size.Width), (int)(ratio_width * img_size.Height)),
						new Rectangle(0, 0, img_size.Width, img_size.Height));
				}
			}
		}

		protected internal override Size DefaultSize
		{
			get
			{
				return new Size(100, 100);
			}
		}

		public override Size DesiredSize
		{
			get
			{
				// Natural image size plus padding; DefaultImage is not taken into account.
				if (_Image != null && _Image.Width > 0)
				{
					Size ret = _Image.Size;
					return AddPadding(ret);
				}

				return base.DesiredSize;
			}
		}

		protected override void OnAutoSizeChanged()
		{
			base.OnAutoSizeChanged();

			// Turning AutoSize off while in AutoSize mode falls back to CenterImage, and turning
			// it on forces AutoSize mode. The field is written directly, so the ImageSizeMode
			// setter's reset and repaint are not run.
			if (_sizeMode == ImageSizeMode.AutoSize && AutoSize == false)
				_sizeMode = ImageSizeMode.CenterImage;

			if (_sizeMode != ImageSizeMode.AutoSize && AutoSize == true)
				_sizeMode = ImageSizeMode.AutoSize;
		}
	}


	public class UIGridView : UIListView
	{
		public UIGridView()
		{
			SetFlags(ScrollViewFlags.AlignCellWidth, false);
		}
		public ScrollDirection ScrollMode
		{
			get { return TouchScrollDirection; }
			// The direction picks which count OnLayoutUpdated derives, so the layout is marked for
			// recomputation.
			set { if (TouchScrollDirection != value) { TouchScrollDirection = value; SetFlags(ElementInternalFlags.LayoutUpdated, true); Invalidate(); } }
		}
		public bool AutoArangeGrid
		{
			// Reads true if either fit flag is set, but the setter sets or clears both together,
			// repainting only when SetFlags returns true.
			get { return HasFlags(ScrollViewFlags.FitColumnsToView) || HasFlags(ScrollViewFlags.FitRowsToView); }
			set { if (SetFlags(ScrollViewFlags.FitColumnsToView | ScrollViewFlags.FitRowsToView, value)) { ResetAutoCellSize(true); Invalidate(); } }
		}
		public virtual int Columns
		{
			get { return m_columns; }
			// Zero is accepted. An explicit count switches off fitting columns to the view, or
			// else the next layout would overwrite it.
			set { if (value < 0) throw new ArgumentException("Value must be a positive number."); m_columns = value; SetFlags(ScrollViewFlags.FitColumnsToView, false); SetFlags(ElementInternalFlags.LayoutUpdated, true); Invalidate(); }
		}
		public virtual int Rows
		{
			get { return m_rows; }
			set { if (value < 0) throw new ArgumentException("Value must be a positive number."); m_rows = value; SetFlags(ScrollViewFlags.FitRowsToView, false); SetFlags(ElementInternalFlags.LayoutUpdated, true); Invalidate(); }
		}
		public int LeftVisibleColumn
		{
			// For example, scroll x 250, origin 0 and cell width 100 give column 2; with a
			// 300-wide view, RightVisibleColumn gives (250+299)/100 = 5.
			get { return (ScrollPosition.X - ViewOrigin.X) / CellSize.Width; }
		}
		public int RightVisibleColumn
		{
			get { return (ScrollPosition.X - ViewOrigin.X + Bounds.Width - 1) / CellSize.Width; }
		}

		internal protected override void OnLayoutUpdated()
		{
			// With no items the counts keep their current values but the document is still set.
			if (DataObjectCount > 0)
			{
				m_cellSize = GetOptimalCellSize();
				Size cellSize = CellSize;
				Size conSize = ContentSize;
				// Horizontal scrolling fixes the rows (from the view height when fitting) and
				// derives the columns; vertical scrolling does the reverse. The ceiling division
				// means 10 items in 3 columns give (10+2)/3 = 4 rows.
				if (TouchScrollDirection == ScrollDirection.Horizontal)
				{
					if (HasFlags(ScrollViewFlags.FitRowsToView) && cellSize.Height > 0)
						m_rows = conSize.Height / cellSize.Height;
					if (m_rows > 0)
						m_columns = (DataObjectCount + m_rows - 1) / m_rows;
				}
				else
				{
					if (HasFlags(ScrollViewFlags.FitColumnsToView) && cellSize.Width > 0)
						m_columns = conSize.Width / cellSize.Width;
					if (m_columns > 0)
						m_rows = (DataObjectCount + m_columns - 1) / m_columns;
				}
			}
			base.SetDocument(m_rows, m_columns, CellSize.Height, CellSize.Width);
		}
	}

	public class UIOptionSectionEventArgs
	{
		OptionSection m_item;
		public UIOptionSectionEventArgs(OptionSection element)
		{
			m_item = element;
		}
		public OptionSection OptionSection { get { return m_item; } }
	}

	public class OptionSectionCollection : System.Collections.CollectionBase
	{
		internal UIOptionView m_owner;
		public OptionSectionCollection(UIOptionView owner) { m_owner = owner; }
		public UIOptionView Owner { get { return m_owner; } }
		internal void SetOwner(UIOptionView owner) { m_owner = owner; }

		public int Add(OptionSection value)
		{
			return List.Add(value);
		}

		public void Insert(int index, OptionSection value)
		{
			List.Insert(index, value);
		}

		public void Remove(OptionSection value)
		{
			List.Remove(value);
		}

		public bool Contains(OptionSection value)
		{
			return List.Contains(value);
		}

		public int IndexOf(OptionSection value)
		{
			return List.IndexOf(value);
		}

		public OptionSection this[int index]
		{
			get
			{
				// Out-of-range reads return null instead of throwing, and out-of-range writes are
				// ignored.
				if (index >= 0 && index < List.Count)
					return (OptionSection)InnerList[index];
				else
					return null;
			}
			set
			{
				if (index >= 0 && index < List.Count)
					List[index] = value;
			}
		}

		protected override void OnInsertComplete(int index, object value)
		{
			// The owner is set before the view is notified, so handlers see a fully attached
			// section; null entries skip both steps.
			OptionSection os = (OptionSection)value;
			if (os != null)
			{
				os.SetOwner(this);
				if (m_owner != null)
					m_owner.OnSectionAdded(new UIOptionSectionEventArgs(os));
			}

			base.OnInsertComplete(index, value);
		}

		protected override void OnRemoveComplete(int index, object value)
		{
			OptionSection os = (OptionSection)value;
			if (os != null)
			{
				// The view is notified while the section still points here, and only then is it
				// detached.
				if (m_owner != null)
					m_owner.OnSectionRemoved(new UIOptionSectionEventArgs(os));
				os.SetOwner(null);
			}
			base.OnRemoveComplete(index, value);
		}

		protected override void OnClear()
		{
			// CollectionBase's Clear does not run OnRemoveComplete, so each item goes through the
			// removal hook here before the list is emptied.
			for (int i = 0; i < Count; i++)
				OnRemoveComplete(i, this[i]);
			base.OnClear();
		}
	}

	[DesignTimeVisible(false), ToolboxItem(false)]
	public class UIDateTimeForm : UIBaseForm, IDateTimeElement
	{
		private DateTime m_today = DateTime.Today;
		/// <summary>
		/// When false, TodayDate follows the clock and m_today is not consulted.
		/// </summary>
		private bool m_bTodayChanged = false;
		private System.Windows.Forms.DateTimePickerFormat m_format = System.Windows.Forms.DateTimePickerFormat.Long;
		private string m_customFormat = string.Empty;
		private bool m_IsNone;
		private bool m_enableMergedDayMonthRoller = false;
		private string m_noneValueText = "None";
		private DateTimeTitleMode m_dateTimeTitleMode = DateTimeTitleMode.Default;
		private DateTimeButtons m_btnType = DateTimeButtons.Default;
		private string m_dateTimeTitleFormat = "{1}"; // 0 - Now; 1 - Value
		/// <summary>
		/// The committed value, kept apart from the roller's live value so that OK/Cancel modes can
		/// discard unconfirmed scrolling.
		/// </summary>
		private DateTime m_value = DateTime.Now;

		public UIDateTimeForm()
			: base()
		{
		}

		[Category("Appearance")]
		[Description("Determines whether dates and times are displayed using standard or custom formatting.")]
		public DateTimePickerFormat Format
		{
			get { return m_format; }
			set
			{
				if (m_format != value)
				{
					m_format = value;
					// The roller may not exist yet; CreateContentElement copies the cached format
					// when it is built.
					if (DateTimeRoller != null)
						DateTimeRoller.Format = m_format;
				}
			}
		}

		[Localizable(true)]
		[Category("Behavior")]
		[DefaultValue("")]
		[Description("The custom format string used to format the date and/or time displayed in the control.")]
		public string CustomFormat
		{
			get { return m_customFormat; }
			set
			{
				if (value != m_customFormat)
				{
					m_customFormat = value;
					// Only an empty string while in Custom format reverts to Long; any other
					// value, including an empty string while Long, switches Format to Custom and
					// passes the string to the roller.
					if (string.IsNullOrEmpty(m_customFormat) && m_format == DateTimePickerFormat.Custom)
						Format = DateTimePickerFormat.Long;
					else
						Format = DateTimePickerFormat.Custom;
					if (DateTimeRoller != null && Format == DateTimePickerFormat.Custom)
						DateTimeRoller.CustomFormat = m_customFormat;
				}
			}
		}

		public bool EnableMergedDayMonthRoller
		{
			get { return m_enableMergedDayMonthRoller; }
			set
			{
				if (value != m_enableMergedDayMonthRoller)
				{
					m_enableMergedDayMonthRoller = value;
					if (DateTimeRoller != null)
						DateTimeRoller.EnableMergedDayMonthRoller = value;
				}
			}
		}

		public DateTimeFormatInfo DateTimeFormatInfo
		{
			// Not cached on the form, so the value lives only in the roller.
			get { return DateTimeRoller.DateTimeFormatInfo; }
			set { DateTimeRoller.DateTimeFormatInfo = value; }
		}

		public string NoneValueText
		{
			get { return m_noneValueText; }
			set { m_noneValueText = value; }
		}

		public DateTimeTitleMode TitleMode
		{
			get { return m_dateTimeTitleMode; }
			set
			{
				if (m_dateTimeTitleMode != value)
				{
					m_dateTimeTitleMode = value;
					// Before initialization only the field changes; OnInitializeComponent applies
					// the title later.
					if (bInitialized)
					{
						if (TitleModeInternal != DateTimeTitleMode.None)
						{
							Title.Text = TitleText;
							ShowTitleBar(true);
						}
						else
						{
							ShowTitleBar(false);
						}
					}
					Invalidate();
				}
			}
		}

		public DateTimeButtons FormButtons
		{
			get { return m_btnType; }
			set
			{
				if (m_btnType != value)
				{
					m_btnType = value;
					if (bInitialized)
					{
						// The buttons are rebuilt from scratch for the new mode and the layout is
						// redone.
						ButtonBar.RemoveButtons();
						OnInitializeButtonBar(ButtonBar);
						Rearrange();
					}
				}
			}
		}

		private DateTimeTitleMode TitleModeInternal
		{
			get
			{
				// Default resolves to the day name for date rollers and to no title for time
				// rollers.
				if (m_dateTimeTitleMode == DateTimeTitleMode.Default)
				{
					bool bTimeControl = this.DateTimeRoller.IsTimeControl;
					if (!bTimeControl)
						return DateTimeTitleMode.DayName;
					else
						return DateTimeTitleMode.None;
				}
				return m_dateTimeTitleMode;
			}
		}

		public string TitleFormat
		{
			get { return m_dateTimeTitleFormat; }
			set
			{
				if (m_dateTimeTitleFormat != value)
				{
					m_dateTimeTitleFormat = value;
					Invalidate();
				}
			}
		}

		public string TitleText
		{
			get
			{
				switch (TitleModeInternal)
				{
					// CurrentDate and CurrentTime show the clock, DayName shows the roller's
					// selected day, and Custom formats with Now as {0} and the roller value as
					// {1}.
					case DateTimeTitleMode.CurrentDate:
						return DateTime.Now.ToLocalTime().ToLongDateString();
					case DateTimeTitleMode.CurrentTime:
						return DateTime.Now.ToLocalTime().ToShortTimeString();
					case DateTimeTitleMode.DayName:
						return DateTimeRoller.Value.ToString("dddd");
					case DateTimeTitleMode.Custom:
						return String.Format(m_dateTimeTitleFormat, DateTime.Now, DateTimeRoller.Value);
				}
				return string.Empty;
			}
		}

		/// <summary>
		/// The roller is initialized first so that IsTimeControl and its Value are usable for the
		/// title; the committed value is pushed last.
		/// </summary>
		protected override void OnInitializeComponent()
		{
			DateTimeRoller.InitializeComponent();
			if (TitleModeInternal != DateTimeTitleMode.None)
			{
				Title.Text = TitleText;
				ShowTitleBar(true);
			}
			else
			{
				ShowTitleBar(false);
			}
			DateTimeRoller.Value = m_value;
		}


		public bool ShowNone
		{
			get
			{
				return m_btnType == DateTimeButtons.Button_None ||
						m_btnType == DateTimeButtons.Buttons_NoneToday;
			}
			set
			{
				if (ShowNone != value)
				{
					// Turning it on always picks None+Today, and turning it off always returns to
					// Default, discarding a previous mode such as OK/Cancel.
					if (value)
						m_btnType = DateTimeButtons.Buttons_NoneToday;
					else
						m_btnType = DateTimeButtons.Default;
					if (bInitialized)
					{
						ButtonBar.RemoveButtons();
						OnInitializeButtonBar(ButtonBar);
						Rearrange();
					}
				}
			}
		}

		protected override void OnInitializeButtonBar(UIFormButtons buttonBar)
		{
			bool bTimeControl = this.DateTimeRoller.IsTimeControl;
			// ButtonCustom1 acts as Today/Now and ButtonCustom2 as None in OnButtonPressed; in
			// Default mode a time roller gets no buttons.
			if (m_btnType == DateTimeButtons.Default)
			{
				if (!bTimeControl)
					buttonBar.AddButton(FormButtonsType.ButtonCustom1, bTimeControl ? "Now" : "Today", HAlignment.Center);
			}
			else if (m_btnType == DateTimeButtons.Button_None)
			{
				buttonBar.AddButton(FormButtonsType.ButtonCustom2, "None", HAlignment.Center);
			}
			else if (m_btnType == DateTimeButtons.Buttons_OKCancel)
			{
				buttonBar.AddButton(FormButtonsType.ButtonOK, "OK", HAlignment.Center);
				buttonBar.AddButton(FormButtonsType.ButtonCancel, "Cancel", HAlignment.Center);
			}
			else if (m_btnType == DateTimeButtons.Buttons_OKTodayCancel)
			{
				buttonBar.AddButton(FormButtonsType.ButtonOK, "OK", HAlignment.Left);
				buttonBar.AddButton(FormButtonsType.ButtonCustom1, bTimeControl ? "Now" : "Today", HAlignment.Center);
				buttonBar.AddButton(FormButtonsType.ButtonCancel, "Cancel", HAlignment.Right);
			}
			else if (m_btnType == DateTimeButtons.Buttons_NoneToday)
			{
				buttonBar.AddButton(FormButtonsType.ButtonCustom2, "None", HAlignment.Center);
				buttonBar.AddButton(FormButtonsType.ButtonCustom1, bTimeControl ? "Now" : "Today", HAlignment.Center);
			}
		}

		public UIDateTimeRoller DateTimeRoller
		{
			get { return (UIDateTimeRoller)base.ContentElement; }
		}

		protected override UIControl CreateContentElement()
		{
			UIDateTimeRoller res = new UIDateTimeRoller();
			res.EnableMergedDayMonthRoller = m_enableMergedDayMonthRoller;
			res.Name = "DateTimeContainer";
			res.Format = this.Format;
			// Any roller selection change flows through OnSelectionChanged to update the title and
			// the committed value.
			res.SelectionChanged += OnSelectionChanged;
			// Settings stored on the form before the roller existed are copied into it here.
			if (m_customFormat != null) res.CustomFormat = m_customFormat;
			return res;
		}

		public DateTime Value
		{
			get { return m_value; }
			// Pushed into the roller only once content children exist; before that it is applied
			// by OnInitializeComponent.
			set { m_value = value; if (Children.Count > 0) DateTimeRoller.Value = m_value; }
		}
		[System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public bool IsNone
		{
			get { return m_IsNone; }
			set { m_IsNone = value; }
		}
		[Browsable(true), Description("The current day."), Category("Behavior")]
		public DateTime TodayDate
		{
			get
			{
				if (m_bTodayChanged)
				{
					return m_today;
				}
				else
				{
					// Without an override this is midnight today for date rollers and the current
					// time when the roller includes the time roller.
					return ((this.DateTimeRoller.m_rollerType & UIDateTimeRoller.RollerType.TimeRoller) != UIDateTimeRoller.RollerType.TimeRoller) ?
						DateTime.Today : DateTime.Now;
				}
			}
			set
			{
				// Setting today's date clears the override, so the getter goes back to following
				// the clock even though m_today is stored.
				if (value != DateTime.Today)
					m_bTodayChanged = true;
				else
					m_bTodayChanged = false;
				if (value != m_today)
				{
					m_today = value;
					Invalidate();
				}
			}
		}

		internal void CloseUp()
		{
			if (DateTimeRoller != null)
				DateTimeRoller.StopScroll();
		}

		protected internal override void OnVisibleChanged(EventArgs e)
		{
			if (Visible && bInitialized)
			{
				// Every show restores the committed value, so a change left unconfirmed in
				// OK/Cancel modes is dropped.
				DateTimeRoller.Value = m_value;
			}
			base.OnVisibleChanged(e);
		}

		public event EventHandler ValueChanged;
		private void OnSelectionChanged(object sender, EventArgs e)
		{
			DateTimeTitleMode titleModeInt = TitleModeInternal;
			// Only these title modes depend on the roller's value, so only they are refreshed.
			if (titleModeInt == DateTimeTitleMode.DayName || titleModeInt == DateTimeTitleMode.Custom)
				Title.Text = TitleText;
			// Without an OK button each roller change commits immediately; with one, m_value waits
			// for OK. ValueChanged is raised in both cases.
			if (this.m_btnType != DateTimeButtons.Buttons_OKCancel &&
				this.m_btnType != DateTimeButtons.Buttons_OKTodayCancel)
			{
				m_IsNone = false;
				this.m_value = DateTimeRoller.Value;
			}
			if (ValueChanged != null)
				ValueChanged(this, e);
		}

		protected override void OnButtonPressed(FormButtonPressedEventArgs e)
		{
			// None only flags IsNone and leaves m_value as it was.
			if (e.ButtonsType == FormButtonsType.ButtonCustom2)
			{
				m_IsNone = true;
			}
			else if (e.ButtonsType == FormButtonsType.ButtonCustom1)
			{
				m_IsNone = false;
				// Today moves the roller to TodayDate and commits what the roller then holds.
				DateTimeRoller.Set(TodayDate, 0);
				this.m_value = DateTimeRoller.Value;
			}
			else if (e.ButtonsType == FormButtonsType.ButtonOK)
			{
				m_IsNone = false;
				this.m_value = DateTimeRoller.Value;
			}
			// Cancel changes nothing here, so the committed value is restored on the next show.
			base.OnButtonPressed(e);
		}

		public event EventHandler ClickOuside;
		protected internal override void OnClick(UIMouseEventArgs e)
		{
			// In modes without OK, a click landing on a non-focusable element counts as a click
			// outside the picker.
			if (this.m_btnType != DateTimeButtons.Buttons_OKTodayCancel && this.m_btnType != DateTimeButtons.Buttons_OKCancel)
			{
				UIElement ue = e.m_element;
				if (!ue.IsFocusable)
				{
					this.OnClickOuside(EventArgs.Empty);
				}
			}
			base.OnClick(e);
		}

		internal void OnClickOuside(EventArgs e)
		{
			// Stops any scroll animation first so that the value committed is the one the roller
			// has settled on; the event is raised in every mode.
			if (this.m_btnType != DateTimeButtons.Buttons_OKTodayCancel && this.m_btnType != DateTimeButtons.Buttons_OKCancel)
			{
				DateTimeRoller.StopScroll();
				m_value = DateTimeRoller.Value;
			}
			if (ClickOuside != null)
				ClickOuside(this, e);
		}
	}
}
