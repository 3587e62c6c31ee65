using System;
using System.Linq;
using Infragistics.Portable.Components;
using Infragistics.Portable.Components.UI;
using Infragistics.Portable.Runtime;
using Infragistics.Controls.Analysis;
using Infragistics.Portable;
using System.ComponentModel;
using Infragistics.Controls.Charts;

namespace Infragistics.Controls.Maps
{
	/// <summary>
	/// Defines a base class for map imagery elements that can be added to the map's ImageryLayers collection.
	/// </summary>
	[DontObfuscate]
	[WFWidget]
	[WfWidgetDescription(true)]
	internal abstract class GeographicMapImagery : Infragistics.Portable.Components.UI.Control, IWidgetInternalObject, INotifyPropertyChanged
	{
		/// <summary>
		/// Set only by code not shown here; while it is null, the interface getter builds a fresh
		/// wrapper on each read.
		/// </summary>
		internal Win.DataVisualization.GeographicMapImagery ExternalObject;

		internal abstract Win.DataVisualization.GeographicMapImagery CreateExternalObject();
		
		/// <summary>
		/// Falls back to a newly created wrapper without storing it, so two reads while
		/// ExternalObject is null return different objects.
		/// </summary>
		object IWidgetInternalObject.ExternalObject
		{
			get { return this.ExternalObject ?? CreateExternalObject(); }
		}
		#region Constructor
		/// <summary>
		/// Creates an instance of the <see cref="GeographicMapImagery"/> class.
		/// </summary>
		protected GeographicMapImagery(XamMultiScaleTileSource tileSource)
			: base()
		{
			// The order matters: TileSource is assigned before CreateView, so an overriding
			// CreateView can already read it.
			this.DefaultStyleKey = typeof(GeographicMapImagery);
			this.TileSource = tileSource;
			this.View = this.CreateView();
			// Called from the constructor, so overrides of CreateView and OnViewCreated run before
			// any derived constructor body.
			OnViewCreated(this.View);
		}

		/// <summary>
		/// UI should override to be notified shortly after a view is created. 
		/// </summary>
		/// <param name="view"></param>
		protected virtual void OnViewCreated(GeographicMapImageryView view)
		{ }

		/// <summary>
		/// Gets the control view
		/// </summary>
		protected virtual GeographicMapImageryView CreateView()
		{
			return new GeographicMapImageryView(this);
		} 
		#endregion //Constructor

		#region Properties
		#region View

		/// <summary>
		/// Gets the view created by UI.
		/// </summary>
		protected GeographicMapImageryView View { get; set; }

		#endregion //View	

		#region public DeferralHandler

		/// <summary>
		/// Gets or sets the IMapRenderDeferralHandler.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[WFSuppressWidgetMember]
		public IMapRenderDeferralHandler DeferralHandler
		{
			get { return _deferralHandler; }
			// The handler is stored even when no image exists yet, so OnMSIProvided can pass it on
			// once an image is supplied.
			set
			{
				_deferralHandler = value;
				if (this.MultiScaleImage != null)
					this.MultiScaleImage.DeferralHandler = value;
			}
		}
		#endregion
		#endregion

		#region MultiScaleImage
		void MultiScaleImage_ImageTilesReady(object sender, EventArgs e)
		{
			if (ImageTilesReady != null)
				ImageTilesReady(this, new EventArgs());
		}

		#region Internal

		/// <summary>
		/// Call only after MultiScaleImage has been set, because it is dereferenced without a null
		/// check. Each call adds the three handlers again, so calling it twice for the same image
		/// raises each forwarded event twice.
		/// </summary>
		internal virtual protected void OnMSIProvided()
		{
			this.MultiScaleImage.ImageTilesReady += new EventHandler<EventArgs>(MultiScaleImage_ImageTilesReady);
			this.MultiScaleImage.DeferralHandler = this.DeferralHandler;
			this.MultiScaleImage.ImagesChanged += new EventHandler<EventArgs>(MultiScaleImage_ImagesChanged);
			this.MultiScaleImage.DownloadingImage += new DownloadingMultiScaleImageEventHandler(MultiScaleImage_DownloadingImage);
		}

		/// <summary>
		/// Forwards the download event with the original args object, so changes a handler makes to
		/// args reach the image.
		/// </summary>
		void MultiScaleImage_DownloadingImage(object sender, DownloadingMultiScaleImageEventArgs args)
		{
			if (DownloadingImage != null)
				DownloadingImage(this, args);
		} 
		#endregion
		#endregion //MultiScaleImage	

		#region Events

		#region PropertyUpdated
		/// <summary>
		/// With no image assigned there is nothing to position, so the refresh is skipped until one
		/// exists.
		/// </summary>
		private void UpdateWindowRect()
		{
			if (this.MultiScaleImage != null)
				this.View.NeedsRefresh();
		}	
		
		/// <summary>
		/// Internal refreshes run first and PropertyChanged is raised last, for every property name
		/// including ones with no case here.
		/// </summary>
		protected void OnPropertyUpdated(string propertyName, object oldValue, object newValue)
		{
			switch (propertyName)
			{
				case WindowRectPropertyName:
					this.UpdateWindowRect();
					break;
				case GeographicMapPropertyName:
					// Unlike WindowRect, this refreshes even before an image exists, because the
					// change also affects adding and removing the imagery on the map.
					this.View.NeedsRefresh();
					break;
			}

			if (this.PropertyChanged != null)
			{
				this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
			}
		} 
		#endregion //PropertyUpdated

		#endregion //Events

		private const string MultiScaleImageTemplatePartName = "MultiScaleImage";
		private const string WindowRectPropertyName = "WindowRect";
		private const string GeographicMapPropertyName = "GeographicMap";

		#region public DependencyProperties

		#region public WindowRect
		/// <summary>
		/// Identifies the <see cref="WindowRect"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty WindowRectProperty =
			 DependencyProperty.Register(WindowRectPropertyName, typeof(Rect), typeof(GeographicMapImagery),
			new PropertyMetadata(Rect.Empty,
				(sender, e) =>
				{
					(sender as GeographicMapImagery).OnPropertyUpdated(WindowRectPropertyName, e.OldValue, e.NewValue);
				}));

		/// <summary>
		/// Gets/sets the WindowRect.
		/// </summary>
		/// <remarks>
		/// <para class="body">
		/// Type: <see cref="Rect"/>
		/// </para>
		/// <para class="body">
		/// Set this property to a value other than the unset value (<see cref="Rect.Empty"/>) 
		/// to measure this control with respect to an absolute window size, rather than
		/// with respect percent of the dimensions of the containing map.  The <see cref="Rect.Width"/>
		/// and <see cref="Rect.Height"/> values result in a window with that aspect ratio. The Width 
		/// and Height values are not meaningful. For example, WindowRect="0,0,720,480" will take 
		/// 1.5 times as much space horizontally as vertically, regardless of the dimensions of the containing 
		/// <see cref="XamGeographicMap"/>.
		/// </para>
		/// </remarks>
		[WFWidgetCategory("Behavior")]
		public Rect WindowRect
		{
			get { return (Rect)this.GetValue(GeographicMapImagery.WindowRectProperty); }
			set { this.SetValue(GeographicMapImagery.WindowRectProperty, value); }
		}
		#endregion //WindowRect

		#region public GeographicMap
		/// <summary>
		/// Identifies the <see cref="GeographicMap"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty GeographicMapProperty =
			DependencyProperty.Register(GeographicMapPropertyName, typeof(XamGeographicMap), typeof(GeographicMapImagery),
			new PropertyMetadata(null, OnGeographicMapChanged));

		/// <summary>
		/// Gets/sets the value of the geographic map.
		/// </summary>
		/// <remarks>
		/// <para class="body">
		/// Type: <see cref="XamGeographicMap"/>
		/// </para>
		/// <para class="body">
		/// Set this property to a value other than null
		/// to have the imagery added and removed from the geographic map.
		/// </para>
		/// </remarks>
		[WFWidgetCategory("Behavior")]
		public XamGeographicMap GeographicMap
		{
			get { return (XamGeographicMap)this.GetValue(GeographicMapImagery.GeographicMapProperty); }
			set { this.SetValue(GeographicMapImagery.GeographicMapProperty, value); }
		}

		static private void OnGeographicMapChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			((GeographicMapImagery)d).OnGeographicMapChanged((XamGeographicMap)e.OldValue, (XamGeographicMap)e.NewValue);
		}
		private void OnGeographicMapChanged(XamGeographicMap oldValue, XamGeographicMap newValue)
		{
			this.OnPropertyUpdated(GeographicMapImagery.GeographicMapPropertyName, oldValue, newValue);
		}
		#endregion // GeographicMap

		/// <summary>
		/// Clear the tile cache of MultiScaleImage
		/// </summary>
		public void ClearTileCache()
		{
			// An all-zero argument set is passed to invalidate the tile layer; with no image
			// assigned this does nothing.
			if (_multiScaleImage != null)
				_multiScaleImage.InvalidateTileLayer(0, 0, 0, 0);
		}

		#endregion // public DependencyProperties	

		#region Events

		/// <summary>
		/// Occurs when the image provided by this image source has changed.
		/// </summary>
		public event EventHandler<EventArgs> ImageTilesReady;

		/// <summary>
		/// Occurs when the image source collection is changed.
		/// </summary>
		public event EventHandler<EventArgs> ImagesChanged;

		/// <summary>
		/// Occurs when the image being displayed in the associated <see cref="XamMultiScaleImage"/> element
		/// begins to be downloaded.
		/// </summary>
		public event DownloadingMultiScaleImageEventHandler DownloadingImage;
		#endregion //Events

		#region Properties
		private IMapRenderDeferralHandler _deferralHandler;
		#region internal MultiScaleImage
		XamMultiScaleImage _multiScaleImage;
		/// <summary>
		/// The change notification uses the template part name "MultiScaleImage", not a
		/// property-specific name.
		/// </summary>
		protected internal XamMultiScaleImage MultiScaleImage
		{
			get { return _multiScaleImage; }
			set
			{
				_multiScaleImage = value;
				if (this.PropertyChanged != null)
					this.PropertyChanged(this, new PropertyChangedEventArgs(MultiScaleImageTemplatePartName));
			}
		}
		#endregion

		#region internal TileSource
		protected internal XamMultiScaleTileSource TileSource { get; set; }
		#endregion //TileSource	

		#endregion //Properties

		#region INotifyPropertyChanged Members

		public event PropertyChangedEventHandler PropertyChanged;

		#endregion

		#region Public Methods
		/// <summary>
		/// Places the tile image under the map's current viewport and returns finalSize unchanged.
		/// With no map, or a size under one pixel in either direction, it returns early, which also
		/// avoids dividing by zero below. MultiScaleImage must be set, since it is used without a
		/// null check.
		/// </summary>
		protected internal Size Refresh(Size finalSize)
		{
			if (GeographicMap == null || finalSize.Width < 1 || finalSize.Height < 1)
				return finalSize;

			Rect absoluteMapViewport = new Rect(0, 0, finalSize.Width, finalSize.Height);
			Rect mapViewport = GeographicMap.GetEffectiveViewport(absoluteMapViewport);

			Rect tiledWorldRect = XamGeographicMap._defaultWorldRect;
			Rect actualWorldRect = GeographicMap.ActualWorldRect;

			// The smaller side of WindowRect is used, so for "0,0,720,480" the scale follows the
			// 480 side.
			double lesserWindowSize = Math.Min(WindowRect.Height, WindowRect.Width);

			// A world rect half as wide as the default tiled world gives ratio 0.5 and halves the
			// viewport width.
			double ratio = actualWorldRect.Width / tiledWorldRect.Width;
			// Zooming in makes the effective viewport smaller than the absolute one. For example,
			// 800 / 400 * 1 * 1 gives a ViewportWidth of 2, so the image spans twice the control
			// width.
			MultiScaleImage.ViewportWidth = (absoluteMapViewport.Width / mapViewport.Width) * lesserWindowSize * ratio;

			NumericXAxis xAxis = GeographicMap.XAxis;
			NumericYAxis yAxis = GeographicMap.YAxis;

			ScalerParams xRangeScaleParams = new ScalerParams(WindowRect, absoluteMapViewport, xAxis.IsInverted);
			xRangeScaleParams.EffectiveViewportRect = mapViewport;

			ScalerParams yRangeScaleParams = new ScalerParams(WindowRect, absoluteMapViewport, yAxis.IsInverted);
			yRangeScaleParams.EffectiveViewportRect = mapViewport;

			// Pixel position of the tiled world's top-left corner, taken from its left edge and
			// bottom value through each axis.
			double pixX = xAxis.GetScaledValue(tiledWorldRect.Left, xRangeScaleParams);
			double pixY = yAxis.GetScaledValue(tiledWorldRect.Bottom, yRangeScaleParams);

			// Converts the pixel offset into image-width units. A corner at pixel -200 on an
			// 800-wide control with ViewportWidth 2 gives an x offset of 0.5.
			double xoffset = -pixX / absoluteMapViewport.Width * MultiScaleImage.ViewportWidth;
			
			// The y offset is also scaled by ViewportWidth and corrected by the control's aspect
			// ratio (height / width), since the image viewport is measured only in width units.
			double yoffset = -pixY / absoluteMapViewport.Height * MultiScaleImage.ViewportWidth * (absoluteMapViewport.Height / absoluteMapViewport.Width);

			MultiScaleImage.ViewportOrigin = new Point(xoffset, yoffset);

			return finalSize;
		}


		#region ProvideContext
		internal void ProvideContext(RenderingContext context)
		{
			this.View.OnContextProvided(context);
		}
		#endregion //ProvideContext	

		#region ProvideViewport
		internal void ProvideViewport(Rect MapViewport)
		{
			this.View.OnViewportProvided(MapViewport);
		} 
		#endregion //ProvideViewport

		#region PublicMethods
		private void MultiScaleImage_ImagesChanged(object sender, EventArgs e)
		{
			if (this.ImagesChanged != null)
				this.ImagesChanged(this, e);
		}
		#endregion //PublicMethods	


		internal void NeedsRefresh()
		{
			this.View.NeedsRefresh();
		}

		internal void PixelScalingRatioChanged(double pixelRatio)
		{
			this.View.PixelScalingRatioChanged(pixelRatio);
		}
		#endregion //Methods	
	}
}
