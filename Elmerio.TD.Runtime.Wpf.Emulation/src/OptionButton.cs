/*
 * A WPF radio button that imitates a forms-style option button with text, an image, alignments and
 * a text/image relation. Setting the text, image or image style rebuilds Content in SetContent.
 * The result is a plain string, a lone image, or a Canvas whose first child is the image (possibly
 * inside a clipping canvas) and whose second child is a Label. ArrangeCanvas then places those
 * children from the current size and alignment settings, and it runs again on resize and, for
 * multiple-image style, on enabled or checked changes. In check style, presses toggle the button
 * through the isSelected field, and most IControl members delegate to Utils or only store values.
 */
using System;
using System.Windows;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows.Media;
using WFI = System.Windows.Forms.Integration;
using WFD = System.Windows.Forms.Design;
using WF = System.Windows.Forms;
using System.Drawing;
using System.Windows.Controls;
using System.Windows.Data;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
	public class OptionButton : RadioButton, ITextControl, IButtonControl
	{
		#region Dependency Properties
		/// <summary>
		/// Registered with default false and AffectsRender, so a change causes a re-render;
		/// OnPropertyChanged keeps it true exactly while Background has a local value.
		/// </summary>
		public static DependencyProperty HasCustomBackgroundProperty;
		#endregion

		#region Constructor
		static OptionButton()
		{
			// Points the default style lookup at RadioButton, so this subclass takes that style
			// rather than needing its own.
			FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(OptionButton), new FrameworkPropertyMetadata(typeof(RadioButton)));
			HasCustomBackgroundProperty = DependencyProperty.Register("HasCustomBackground", typeof(bool), typeof(OptionButton), new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.AffectsRender));
		}
		#endregion

		#region Construction
		public OptionButton()
		{
			controls = new ControlList(this);
			this.VerticalContentAlignment = VerticalAlignment.Center;
			this.HorizontalContentAlignment = HorizontalAlignment.Center;
			Application.InitializeStyle(this);
		}
		#endregion

		#region Overrides
		protected internal bool ShowFocusCues
		{
			get
			{
				return false;
			}
		}

		protected override void OnInitialized(EventArgs e)
		{
			base.OnInitialized(e);
		}

		/// <summary>
		/// The group's Selection is assigned on every call without looking at Checked; nothing
		/// happens when no group is set.
		/// </summary>
		public override void OnCheckedChanged(EventArgs arg)
		{
			if (OptionButtonGroup != null)
			{
				OptionButtonGroup.Selection = this;
			}
		}

		protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
		{
			base.OnPropertyChanged(e);

			// Check style makes the button a toggle. A press flips isSelected and writes it to
			// Checked, and any later IsChecked change that disagrees with isSelected is set back.
			// Example: an unchecked button is pressed, so isSelected and Checked become true; if
			// IsChecked is then set false, isSelected (true) differs from Checked (false), so
			// IsChecked returns to true.
			if (buttonStyle == BtnStyle.Check)
			{
				if ( e.Property == System.Windows.Controls.Primitives.ButtonBase.IsPressedProperty && (bool) e.NewValue)
				{
					isSelected = !Checked;
					Checked = isSelected;
				}
				else
					if (e.Property == System.Windows.Controls.Primitives.ToggleButton.IsCheckedProperty)
						if (isSelected != Checked)
							this.IsChecked = isSelected;
			}
					
			// True only for a local value; a Background from a style or inheritance reads as unset
			// and gives false.
			if (e.Property == Control.BackgroundProperty)
			{
				HasCustomBackground = ReadLocalValue(Control.BackgroundProperty) == DependencyProperty.UnsetValue ? false : true;
			}
			else
				if (imageStyle == ImgStyle.ImageMultiple && (e.Property == UIElement.IsEnabledProperty || e.Property == System.Windows.Controls.Primitives.ToggleButton.IsCheckedProperty))
				{
					ArrangeCanvas();
				}
				else
					if (e.Property == FrameworkElement.ActualWidthProperty || e.Property == FrameworkElement.ActualHeightProperty)
						if ((double)e.OldValue != 0)
							ArrangeCanvas();
		}

		[Browsable(false)]
		public FlatStyle FlatStyle
		{
			get
			{
				Debug.Assert(true, "Not Implemented");
				return flatStyle;
			} 
			set
			{ 
				Debug.Assert(true, "Not Implemented");
				flatStyle = value;
			}
		}

		public bool HasCustomBackground
		{
			get { return (bool)GetValue(HasCustomBackgroundProperty); }
			set { SetValue(HasCustomBackgroundProperty, value); }
		}
	
		public OptionButtonGroup OptionButtonGroup
		{
			get;
			set;
		}

		/// <summary>
		/// Reading assumes IsChecked is not null, because Value on a null Nullable&lt;bool&gt;
		/// throws InvalidOperationException.
		/// </summary>
		public bool Checked
		{
			get
			{
				return IsChecked.Value; 
			}
			set 
			{
				IsChecked = value;  
			}
		}

		/// <summary>
		/// Setting the image rebuilds Content, so any earlier canvas, label and image elements are
		/// replaced.
		/// </summary>
		[TypeConverter(typeof(ImageConverter))]
		public virtual System.Drawing.Image Image
		{
			get{ return image; }
			set
			{ 
				image = value;
				SetContent();
			}
		}

		public virtual ImgStyle ImageStyle
		{
			get{ return imageStyle; }
			set
			{ 
				imageStyle = value;
				SetContent();
			}
		}

		/// <summary>
		/// Changes behaviour only in OnPropertyChanged; Content is not rebuilt.
		/// </summary>
		public virtual BtnStyle ButtonStyle
		{
			get{ return buttonStyle;}
			set{ buttonStyle = value; }
		}
			
		/// <summary>
		/// Only re-places children. The label and canvas alignments picked in SetContent from the
		/// old value stay until text, image or image style is set again.
		/// </summary>
		public Alignment TextAlign
		{
			get { return textAlignment; }
			set 
			{
				textAlignment = value;
				ArrangeCanvas();
			}
		}

		public Alignment ImageAlign
		{
			get { return imageAlignment; }
			set 
			{
				imageAlignment = value;
				ArrangeCanvas();
			}
		}

		public TextImageRelation TextImageRelation
		{
			get { return textImageRelation; }
			set 
			{
				textImageRelation = value;		
				ArrangeCanvas();
			}
		}
				
		public string TextInternal
		{
			get{ return text; }
			// The value goes through Utils.RemoveCRLF before it is stored, and Content is rebuilt
			// from it.
			set{ text = Utils.RemoveCRLF(value); SetContent();}
		}
		
		public void NotifyDefault(bool value)
		{
		}

		/// <summary>
		/// Negating a Nullable&lt;bool&gt; leaves null as null, so an indeterminate button stays
		/// indeterminate.
		/// </summary>
		public void PerformClick()
		{
			IsChecked = !IsChecked;
		}

		public DialogResult DialogResult
		{
			get;
			set;
		}
		#endregion 

		#region Helper Methods
		/// <summary>
		/// Maps textAlignment to WPF alignments, then builds Content from what is present. Text
		/// plus image gives a Canvas with the image element at index 0 and the Label at index 1.
		/// Text alone gives a string, an image alone gives an Image or nested canvases, and neither
		/// gives an empty string. ArrangeCanvas relies on this child order.
		/// </summary>
		private void SetContent()
		{
			System.Windows.VerticalAlignment verticalAlignment = VerticalContentAlignment;
			System.Windows.HorizontalAlignment horzAlignment = HorizontalContentAlignment;

			switch (textAlignment)
			{
				case Alignment.TopLeft:
					verticalAlignment = VerticalAlignment.Top;
					horzAlignment = HorizontalAlignment.Left;
					break;
				case Alignment.TopCenter:
					verticalAlignment = VerticalAlignment.Top;
					horzAlignment = HorizontalAlignment.Center;
					break;
				case Alignment.TopRight:
					verticalAlignment = VerticalAlignment.Top;
					horzAlignment = HorizontalAlignment.Right;
					break;
				case Alignment.MiddleLeft:
					verticalAlignment = VerticalAlignment.Center;
					horzAlignment = HorizontalAlignment.Left;
					break;
				case Alignment.MiddleCenter:
					verticalAlignment = VerticalAlignment.Center;
					horzAlignment = HorizontalAlignment.Center;
					break;
				case Alignment.MiddleRight:
					verticalAlignment = VerticalAlignment.Center;
					horzAlignment = HorizontalAlignment.Center;
					horzAlignment = HorizontalAlignment.Right;
					break;
				case Alignment.BottomLeft:
					verticalAlignment = VerticalAlignment.Bottom;
					horzAlignment = HorizontalAlignment.Left;
					break;
				case Alignment.BottomCenter:
					verticalAlignment = VerticalAlignment.Bottom;
					horzAlignment = HorizontalAlignment.Center;
					break;
				// Dflt and BottomRight have no case of their own, so both fall here and centre the
				// text.
				default: 
					verticalAlignment = VerticalAlignment.Center;
					horzAlignment = HorizontalAlignment.Center;
					break;
			}
			if (!String.IsNullOrEmpty(text) && image != null)
			{
				Canvas canvas = new Canvas();
				System.Windows.Controls.Image wpfImage = new System.Windows.Controls.Image();
				System.Windows.Controls.Label label = new System.Windows.Controls.Label();
				Binding binding = new Binding("Foreground");

				// Image
				wpfImage.Stretch = Stretch.None;
				wpfImage.Source = Utils.GetImageSource(image);
				// Sizes the element to the source's size in device-independent units; with
				// Stretch.None the image keeps that natural size.
				wpfImage.Width = wpfImage.Source.Width;	
				wpfImage.Height = wpfImage.Source.Height;

				// Label
				label.Content = text;
				label.VerticalAlignment = verticalAlignment;
				label.HorizontalAlignment = horzAlignment;
				label.Padding = new Thickness(0);

				// Canvas
				canvas.Height = wpfImage.Height + 20;
				canvas.VerticalAlignment = verticalAlignment;
				canvas.Focusable = true;

				// Colours
				binding.Source = this;
				// Binding the label's Foreground to the button makes foreground changes show up
				// without rebuilding the content.
				label.SetBinding(System.Windows.Controls.Label.ForegroundProperty, binding);

				VerticalContentAlignment = verticalAlignment;
				HorizontalContentAlignment = horzAlignment;
				
				FrameworkElement imageCanvas;
				if (imageStyle == ImgStyle.ImageSingle)
				{
					imageCanvas = wpfImage;
				}
				else
				{
					// The clipping canvas lets ArrangeCanvas shift the image inside it so that
					// only one slice shows.
					imageCanvas = new Canvas(){Children = {wpfImage}, ClipToBounds = true};
				}
				
				canvas.Children.Add(imageCanvas);
				canvas.Children.Add(label);
				Content = canvas;
				ArrangeCanvas();
			}
			else if(!String.IsNullOrEmpty(text))
			{
				VerticalContentAlignment = verticalAlignment;
				HorizontalContentAlignment = horzAlignment;
				Content = text;
			}
			else if(image != null)
			{
				System.Windows.Controls.Image wpfImage = new System.Windows.Controls.Image();
				wpfImage.Source = Utils.GetImageSource(image);
				wpfImage.Stretch = Stretch.None;

                FrameworkElement imageCanvas;
                if (imageStyle == ImgStyle.ImageSingle)
                {
                    // Width and Height are NaN until set explicitly; ArrangeCanvas assigns them
                    // again for a lone Image.
                    wpfImage.Width = Width;
                    wpfImage.Height = Height;
                    imageCanvas = wpfImage;
                }
                else
                {
                    // The clipping canvas sits inside an outer canvas, so Content is a Canvas with
                    // one child and ArrangeCanvas takes its image-only path.
                    Canvas canvas = new Canvas();

                    canvas.Children.Add(wpfImage);
                    imageCanvas = canvas;

                    canvas.ClipToBounds = true;
                    canvas = new Canvas();
                    canvas.Children.Add(imageCanvas);
                    imageCanvas = canvas;
                }  

				Content = imageCanvas;
                ArrangeCanvas();
			}
			else
			{
				Content = "";
			}
		}

		/// <summary>
		/// Lays out whatever SetContent produced for the button's current size. A Canvas gets
		/// rectangles for the image and the text. A lone Image is sized to the button, and any
		/// other content takes its content alignment from textAlignment.
		/// </summary>
		private void ArrangeCanvas()
		{
			if (Content == null)
			{
				return;
			}

			if (Content is Canvas)
			{
				Canvas canvasControl = Content as Canvas;
				FrameworkElement imageFrameworkElement = (canvasControl.Children[0] as FrameworkElement);

				// Before the first layout the actual size is 0, so the explicit size is used; if
				// that is also unset (NaN), layout waits for a later call.
				double contentWidth = ActualWidth == 0 ? Width : ActualWidth;
				double contentHeight = ActualHeight == 0 ? Height : ActualHeight; 
				Rect textRec = new Rect(); 
				Rect imgRec = new Rect();

				if (double.IsNaN(contentWidth) || double.IsNaN(contentHeight))
				{
					return;
				}

				// Image
				System.Windows.Controls.Image wpfImage;
				if(imageFrameworkElement is System.Windows.Controls.Image)
				{
					wpfImage = imageFrameworkElement as System.Windows.Controls.Image;
				}
				else
				{
					Canvas canvas = imageFrameworkElement as Canvas;
					wpfImage = canvas.Children[0] as System.Windows.Controls.Image;
				}
		
				double imgHeight;
				double imgWidth;
				// PixelWidth and PixelHeight ignore the bitmap's DPI, unlike Source.Width and
				// Source.Height used for other source types.
				var bitmap = wpfImage.Source as System.Windows.Media.Imaging.BitmapImage;
				if(bitmap != null)
				{
					imgHeight = bitmap.PixelHeight;
					imgWidth = bitmap.PixelWidth;
				}
				else
				{
					imgHeight = wpfImage.Source.Height;
					imgWidth = wpfImage.Source.Width; 
				}

				System.Windows.Controls.Label wpfLabel;
                // With only the image, a throwaway label is created so the shared code below has
                // one to size; it is never added to the canvas. Example: an 80x30 button gives
                // imgRec (0,2,74,22).
                if (canvasControl.Children.Count == 1)
                {
                    wpfLabel = new System.Windows.Controls.Label();
                    imgRec = new Rect(0, 2, contentWidth - 6, contentHeight - 8);
                    textRec = new Rect(0, 0, 0, 0);
                }
				else
				{
					// TextRect
					var typeface = new System.Windows.Media.Typeface(FontFamily, FontStyle, FontWeights.Normal, new FontStretch());
					var formattedText = new System.Windows.Media.FormattedText(text, System.Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, typeface, FontSize, this.Foreground);
					var size = formattedText.BuildGeometry(new System.Windows.Point(0, 0)).Bounds;
					double contentRectHeight = contentHeight - 4; 
					double rectWidth = contentWidth - 6; 
				
					wpfLabel = canvasControl.Children[1] as System.Windows.Controls.Label;

					switch (textImageRelation)
					{
						case TextImageRelation.Dflt:
							// Example: with height 60 and text height 14, the image gets y=2 and
							// height 36, and the text gets y=38 and height 22.
							imgRec  = new Rect(0, 2, rectWidth, contentHeight - size.Height - 10); //image
							textRec = new Rect(0, contentHeight - size.Height - 8, rectWidth, size.Height + 8); //text
							break;
						case TextImageRelation.ImageAbove:
						{
							// Image above text. A top-aligned image sits at y=2, and the text
							// takes the rest below it with a 4-unit gap.
							switch (imageAlignment)
							{
								case Alignment.TopLeft:
								case Alignment.TopCenter:
								case Alignment.TopRight:
									imgRec  = new Rect(0, 2, rectWidth, imgHeight); //image
									textRec = new Rect(0, imgHeight + 6, rectWidth, contentHeight - imgHeight - 8); //text
									break;
								case Alignment.Dflt:
								case Alignment.MiddleLeft:
								case Alignment.MiddleCenter:
								case Alignment.MiddleRight:
									if (textAlignment == Alignment.BottomLeft || textAlignment == Alignment.BottomCenter || textAlignment == Alignment.BottomRight) 
									{
										// Example: with height 60, image 16 and text 14, the spare
										// space is 22. Halving it puts the image at 11 and the
										// text at 31; the quarter split below puts them at 5.5 and
										// 25.5.
										double topValue = (contentHeight - imgHeight - size.Height - 8) / 2;
										imgRec = new Rect(0, topValue, rectWidth, imgHeight); //image
										textRec = new Rect(0, topValue + imgHeight + 4, rectWidth, size.Height + 2); //text
									}
									else 
									{
										double topValue = (contentHeight - imgHeight - size.Height - 8) / 4;
										imgRec = new Rect(0, topValue, rectWidth, imgHeight); //image
										textRec = new Rect(0, topValue + imgHeight + 4, rectWidth, size.Height + 2); //text
									}
									break;
								case Alignment.BottomLeft:
								case Alignment.BottomCenter:
								case Alignment.BottomRight:
									if (textAlignment == Alignment.BottomLeft || textAlignment == Alignment.BottomCenter || textAlignment == Alignment.BottomRight) 
									{
										// The text sits 4 above the bottom edge, and the image
										// sits just above the text.
										double topValue = (contentHeight - size.Height - 4); 
										imgRec  = new Rect(0, topValue - imgHeight - 2, rectWidth, imgHeight); //image
										textRec = new Rect(0, topValue, rectWidth, size.Height + 2); //text
									}
									else 
									{
										double topValue = (contentHeight - imgHeight - size.Height - 8) / 2; 
										imgRec  = new Rect(0, topValue, rectWidth, imgHeight); //image
										textRec = new Rect(0, topValue + imgHeight + 4, rectWidth, size.Height + 2); //text
									}
									break;
								}
							break;
						}
						case TextImageRelation.TextAbove:
						{
							// Text above image. The cases are checked in order: top-aligned text
							// first, then a bottom-aligned image, then bottom-aligned text, then
							// the rest.
							if (textAlignment == Alignment.TopLeft || textAlignment == Alignment.TopCenter || textAlignment == Alignment.TopRight)
							{
								textRec = new Rect(0, 3, rectWidth, size.Height + 2); //text
								imgRec = new Rect(0, size.Height + 5, rectWidth, contentHeight - size.Height - 8); //image
							}
							else if (imageAlignment == Alignment.BottomLeft || imageAlignment == Alignment.BottomCenter || imageAlignment == Alignment.BottomRight) 
							{
								textRec = new Rect(0, 2, rectWidth, contentHeight - imgHeight - 8); //text
								imgRec = new Rect(0, contentHeight - imgHeight - 3, rectWidth, imgHeight); //image
							}
							else if (textAlignment == Alignment.BottomLeft || textAlignment == Alignment.BottomCenter || textAlignment == Alignment.BottomRight) 
							{
								double topValue = (contentHeight - size.Height - imgHeight - 8) / 2 + 2 - (imgHeight) / 2; 
								textRec = new Rect(0, topValue, rectWidth, size.Height + 2); //text
								imgRec = new Rect(0, topValue + size.Height + 4, rectWidth, contentHeight - topValue - size.Height - 4); //image
							}
							else 
							{
								double topValue = (contentHeight - size.Height - imgHeight - 8) / 2; 
								textRec = new Rect(0, 2, rectWidth, topValue + (size.Height)/2 + 4); //text
								imgRec = new Rect(0, topValue + (size.Height)/2  + 8, rectWidth, contentHeight - topValue - (size.Height/2) - 12); //image
							}
							break;
						}
						case TextImageRelation.TextBefore:
						{ 
							// Text before image. Left-aligned text takes its own width, and the
							// image takes what is left; a right-aligned image is pinned to the
							// right edge.
							if (textAlignment == Alignment.TopLeft || textAlignment == Alignment.MiddleLeft || textAlignment == Alignment.BottomLeft)
							{
								textRec = new Rect(0, 2, size.Width + 2, contentRectHeight); //text
								imgRec = new Rect(size.Width + 4, 2, contentWidth  - size.Width - 8, contentRectHeight); //image
							}
							else if (imageAlignment == Alignment.TopRight || imageAlignment == Alignment.MiddleRight || imageAlignment == Alignment.BottomRight) 
							{
								textRec = new Rect(0, 2, contentWidth - imgWidth  - 8, contentRectHeight); //text
								imgRec = new Rect(contentWidth - imgWidth - 4, 2, imgWidth, contentRectHeight); //image
							}
							else 
							{
								// Example: width 100, image 16 and text 40 give leftValue 18. The
								// text rect is 62 wide, and the image starts at 62 with width 34.
								double leftValue = (contentWidth - imgWidth - size.Width - 8) / 2;
								textRec = new Rect(0, 2, size.Width + 4 + leftValue, contentRectHeight); //text
								imgRec = new Rect(size.Width + 4 + leftValue, 2, contentWidth  - size.Width - leftValue - 8, contentRectHeight); //image
							}
							break;
						}
						case TextImageRelation.ImageBefore:
						{
							// Image before text. A left-aligned image starts at 0 with the text 4
							// after it, and the text width is capped at the space that remains.
							switch (imageAlignment)
							{
								case Alignment.TopLeft:
								case Alignment.MiddleLeft:
								case Alignment.BottomLeft:
									imgRec = new Rect(0, 2, imgWidth, contentRectHeight); //image
									textRec = new Rect(imgWidth + 4, 2, Math.Min(size.Width, contentWidth  - imgWidth - 8), contentRectHeight); //text
									break;
								case Alignment.Dflt:
								case Alignment.TopCenter:
								case Alignment.MiddleCenter:
								case Alignment.BottomCenter:
									if(textAlignment == Alignment.TopRight || textAlignment == Alignment.MiddleRight || textAlignment == Alignment.BottomRight)
									{
										// Right-aligned text halves the spare width before the
										// image; other text alignments use a quarter, which moves
										// the pair further left.
										double leftValue = (contentWidth - imgWidth - size.Width - 8) / 2 - 2;
										imgRec = new Rect(leftValue, 2, imgWidth, contentRectHeight); //image
										textRec = new Rect(leftValue + imgWidth + 4, 2,size.Width + 2, contentRectHeight); //text
									}
									else
									{
										double leftValue = (contentWidth - imgWidth - size.Width - 8) / 4 - 2;
										imgRec = new Rect(leftValue, 2, imgWidth, contentRectHeight); //image
										textRec = new Rect(leftValue + imgWidth + 4, 2,size.Width + 2, contentRectHeight); //text
									}
									break;
								case Alignment.TopRight:
								case Alignment.MiddleRight:
								case Alignment.BottomRight:
									if(textAlignment == Alignment.TopRight || textAlignment == Alignment.MiddleRight || textAlignment == Alignment.BottomRight)
									{
										// Right-aligned text ends 4 short of the usable width, and
										// the image sits 4 to its left.
										double leftValue = rectWidth - size.Width - 2 - 2;
										imgRec = new Rect(leftValue - imgWidth - 4, 2, imgWidth, contentRectHeight); //image
										textRec = new Rect(leftValue, 2, size.Width + 2, contentRectHeight); //text
									}
									else
									{
										double leftValue = (contentWidth - imgWidth - size.Width - 8) / 2 - 2;
										imgRec = new Rect(leftValue, 2, imgWidth, contentRectHeight); //image
										textRec = new Rect(leftValue + imgWidth + 4, 2, size.Width + 2, contentRectHeight); //text
									}
									break;
								}
								break;
							}
						case TextImageRelation.Overlap:
							// Overlap stacks both in the same rect, and both are centred below.
							imgRec = new Rect(0, 2, rectWidth, contentRectHeight); //image
							textRec = new Rect(0, 2, rectWidth, contentRectHeight); //text
							break;					
					}
				}
				
				// Label
				wpfLabel.Width = textRec.Width;
				wpfLabel.Height = textRec.Height;
				Canvas.SetTop(wpfLabel, textRec.Y);
				Canvas.SetLeft(wpfLabel, textRec.X);

				System.Windows.VerticalAlignment vertAlignment;
				System.Windows.HorizontalAlignment horzAlignment;

				if (textImageRelation == TextImageRelation.Overlap)
				{
					vertAlignment = VerticalAlignment.Center;
					horzAlignment = HorizontalAlignment.Center;
				}
				else
				{
					Button.GetAlignment(textAlignment, out vertAlignment, out horzAlignment);
				}

				wpfLabel.VerticalContentAlignment = vertAlignment;
				wpfLabel.HorizontalContentAlignment = horzAlignment;

				// Image
				if (textImageRelation == TextImageRelation.Overlap)
				{
					vertAlignment = VerticalAlignment.Center;
					horzAlignment = HorizontalAlignment.Center; 
				}
				else
				{
					Button.GetAlignment(imageAlignment, out vertAlignment, out horzAlignment); 
				}
				wpfImage.VerticalAlignment = vertAlignment;
				wpfImage.HorizontalAlignment = horzAlignment;

				// A lone image shrinks uniformly only when its rect is smaller than the image in
				// either direction; otherwise it keeps its natural size inside the rect.
				if (imageStyle == ImgStyle.ImageSingle)
				{
					wpfImage.Stretch = imgRec.Width < imgWidth || imgRec.Height < imgHeight ? Stretch.Uniform : Stretch.None;
					wpfImage.Width = imgRec.Width;
					wpfImage.Height = imgRec.Height;
						
					Canvas.SetTop(wpfImage, imgRec.Y);
					Canvas.SetLeft(wpfImage, imgRec.X);
				}
				else //MultipleImage
				{
					// The adjusted rect sizes the clipping canvas, so it decides the area of the
					// strip that shows.
					imgRec = Button.AdjustImageRect(imgRec, wpfImage, horzAlignment, vertAlignment, true);
					imageFrameworkElement.Width = imgRec.Width;
					imageFrameworkElement.Height = imgRec.Height;

					Canvas.SetTop(imageFrameworkElement, imgRec.Y);
					Canvas.SetLeft(imageFrameworkElement, imgRec.X);

					if (imgRec.Width < imgWidth)
					{
						wpfImage.Stretch = Stretch.Uniform;
						wpfImage.Width = imgRec.Width;
					}
					else
					{
						wpfImage.Stretch = Stretch.None;
						wpfImage.Width = imgWidth;
					}

					wpfImage.Height = imgHeight;
					// Selects the slice by shifting the strip up. Example: with a 16-high slot,
					// enabled and unchecked gives 0, checked gives -16, and disabled gives -32.
					Canvas.SetTop(wpfImage, this.IsEnabled ? this.Checked ? -imgRec.Height : 0 : -imgRec.Height * 2);
					Canvas.SetLeft(wpfImage, 0);
				}
				 
				// The outer canvas always covers the whole button, so the rect coordinates above
				// are relative to the button's corner.
				canvasControl.Width = contentWidth;
				canvasControl.Height = contentHeight;
			}
			else if (Content is System.Windows.Controls.Image)
			{
				System.Windows.Controls.Image image = Content as System.Windows.Controls.Image;
				// An unset Width or Height is NaN, so these comparisons are false and the image
				// keeps Stretch.None.
				image.Stretch = Width < image.Source.Width || Height < image.Source.Height ? Stretch.Uniform : Stretch.None;
				image.Width = Width;
				image.Height = Height;
				System.Windows.VerticalAlignment verticalAlignment;
				System.Windows.HorizontalAlignment horzAlignment;
				Button.GetAlignment(imageAlignment, out verticalAlignment, out horzAlignment);
				image.VerticalAlignment = verticalAlignment;
				image.HorizontalAlignment = horzAlignment; 
			}
			else
			{
				// Plain text content only needs the content alignment updated.
				System.Windows.VerticalAlignment verticalAlignment;
				System.Windows.HorizontalAlignment horzAlignment;
				Button.GetAlignment(textAlignment, out verticalAlignment, out horzAlignment);
				VerticalContentAlignment = verticalAlignment;
				HorizontalContentAlignment = horzAlignment;
			}
		}
		#endregion // Helper Methods

		#region Inherited ITextControl
		#region 1. Itegration
		public string BaseTypeName
		{
			get;
			set;
		}
		#endregion 
		#endregion // Inherited ITextControl

		#region Implemented IControl
		#region 1. Integration
		public string StatusText
		{
			get;
			set;
		}

		public bool FontUnderline
		{
			get;
			set;
		}

		public bool FontStrikethrough
		{
			get;
			set;
		}

		[Browsable(false)]
		public double Bottom
		{
			get{ return Utils.GetBottom(this);}
			set{ Utils.SetBottom(this, value);}
		}

		[Browsable(false)]
		public ControlList Controls
		{
			get { return controls;}
		}
		
		[TypeConverter(typeof(System.Drawing.ColorConverter))]
		[Browsable(false)]
		public System.Drawing.Color BackColor
		{
			get
			{
				// An explicitly set colour takes priority; setting Color.Empty makes the getter
				// read from Utils again.
				if (!backColor.IsEmpty)
					return backColor;
				return Utils.GetBackColor(this);
			}
			set
			{ 
				backColor = value;
				Utils.SetBackColor(this, value);
			}
		}

		[Browsable(false)]
		public bool Enabled
		{
			get{ return Utils.GetEnabled(this);}
			set{ Utils.SetEnabled(this, value);}
		}

		[Browsable(false)]
		public bool Focused
		{
			get;
			set;
		}

		[Browsable(false)]
		public System.Drawing.Font Font
		{
			get{ return Utils.GetFont(this);}
			set{ Utils.SetFont(this, value);}
		}

		[Browsable(false)]
		[TypeConverter(typeof(System.Drawing.ColorConverter))]
		public System.Drawing.Color ForeColor
		{
			get
			{
				// Same rule as BackColor: a non-empty stored colour wins, otherwise the value
				// comes from Utils.
				if (!foreColor.IsEmpty)
					return foreColor;
				return Utils.GetForeColor(this);
			}
			set
			{ 
				foreColor = value;
				Utils.SetForeColor(this, value);
			}
		}
		
		public string InternalName
		{
			get;
			set;
		}

		[Browsable(false)]
		public System.IntPtr Handle
		{
			// new IntPtr() is zero, so every call returns a zero handle.
			get{ return new System.IntPtr(); }
		}

		[Browsable(false)]
		public bool IsDisposed
		{
			get;
			set;
		}

		[Browsable(false)]
		public double Left
		{
			get{ return Utils.GetLeft(this);}
			set{ Utils.SetLeft(this, value);}
		}

		[Browsable(false)]
		public IControl ParentControl
		{ 
			get{ return Utils.GetParentControl(this);}
			set{ Utils.SetParentControl(this, value);}
		}
		
		[Browsable(false)]
		public Form ParentForm
		{
			get{ return FindForm();}
		}

		[Browsable(false)]
		public double Right
		{
			get{ return Utils.GetRight(this);}
			set{ Utils.SetRight(this, value);}
		}

		[Browsable(false)]
		public System.Windows.Size Size
		{
			get{ return Utils.GetSize(this);}
			set{ Utils.SetSize(this, value);}
		}

		[Browsable(false)]
		public bool TabStop
		{
			get{ return Utils.GetTabStop(this);}
			set{ Utils.SetTabStop(this, value);}
		}
		
		[Browsable(false)]
		public virtual string Text
		{
			get{ return Utils.GetText(this);}
			set{ Utils.SetText(this, value);}
		}
		
		[Browsable(false)]
		public double Top
		{
			get{ return Utils.GetTop(this);}
			set{ Utils.SetTop(this, value);}
		}

		[Browsable(false)]
		public bool Visible
		{
			get{ return Utils.GetVisible(this);}
			set{ Utils.SetVisible(this, value);}
		}
		#endregion

		#region 2. API
		public void BringToFront()
		{
			Utils.BringToFront(this);
		}

		public void DoDragDrop(object value, DragDropEffects effects)
		{
			System.Windows.DragDrop.DoDragDrop(this, value, effects);
		}
		
		public void Dispose()
		{
			// Only sets the flag; nothing is released.
			IsDisposed = true;
		}

		public Form FindForm()
		{
			return Form.FindForm(this);
		}

		public void Hide()
		{
			Visible = false;
		}

		public void Invalidate()
		{}

		public void Select()
		{
			Utils.Select(this);
		}

		protected  void SetStyle(ControlStyles flag, bool value)
		{
		}

		public void Refresh()
		{
		}

		public void Show()
		{
			Visible =  true;
		}

		public void Update()
		{
		}
		#endregion
		#endregion // Implemented IControl

		#region 3. Events
		/// <summary>
		/// The empty override leaves nothing running for OnClick(EventArgs) on this button.
		/// </summary>
		public override void OnClick(EventArgs e)
		{}

		/// <summary>
		/// These event hooks do nothing here; subclasses can override them.
		/// </summary>
		public virtual void OnDragDrop(DragEventArgs arg)
		{}
	
		public virtual void OnDragEnter(DragEventArgs arg)
		{}

		public virtual void OnDragLeave(DragEventArgs arg)
		{}
		
		public virtual void OnDragStart(DragEventArgs arg)
		{}

		public virtual void OnDragOver(DragEventArgs arg)
		{}

		public virtual void OnGotFocus(EventArgs arg)
		{}

		public virtual void OnEnter(EventArgs arg)
		{}

		public virtual void OnGiveFeedback(GiveFeedbackEventArgs gfbevent)
		{}

		public virtual void OnLeave(EventArgs arg)
		{}

		public virtual void OnLostFocus(EventArgs arg)
		{}

		public virtual void OnKeyDown(KeyEventArgs args)
		{}

		public virtual void OnKeyPress(KeyEventArgs args)
		{}

		public virtual void OnKeyUp(KeyEventArgs args)
		{}

		public virtual void OnMouseDown(MouseEventArgs arg)
		{}

		public virtual void OnMouseEnter(EventArgs arg)
		{}

		public virtual void OnMouseMove(MouseEventArgs arg)
		{}

		public virtual void OnMouseUp(MouseEventArgs arg)
		{}

		public virtual void OnDoubleClick(EventArgs arg)
		{}

		public virtual void OnQueryContinueDrag(QueryContinueDragEventArgs args)
		{}

		public virtual void OnValidating(CancelEventArgs args)
		{
		}

		/// <summary>
		/// The explicit IControl members read and write the framework's own TabIndex and ToolTip
		/// properties.
		/// </summary>
		int IControl.TabIndex
		{
			get { return this.TabIndex; }
			set { this.TabIndex = value; }
		}

		object IControl.ToolTip
		{
			get { return this.ToolTip; }
			set { this.ToolTip = value; }
		}

		#endregion //3. Events

		#region 4. Internal variables
		private Alignment textAlignment;
		private Alignment imageAlignment;
		private System.Drawing.Image image;
		private ImgStyle imageStyle;
		/// <summary>
		/// Radio is the default, so check-style toggling happens only after ButtonStyle is set.
		/// </summary>
		private BtnStyle buttonStyle = BtnStyle.Radio;
		private string text;
		private ControlList controls;
		private TextImageRelation textImageRelation;
		private FlatStyle flatStyle;
		private System.Drawing.Color backColor;
		private System.Drawing.Color foreColor;
		/// <summary>
		/// Holds the state chosen by the last press in check style, and OnPropertyChanged uses it
		/// to set back IsChecked changes that disagree.
		/// </summary>
		private bool isSelected = false;
		#endregion // Internal variables

	}

}
