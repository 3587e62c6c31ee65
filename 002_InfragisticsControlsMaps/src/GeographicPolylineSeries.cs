using System;
using Infragistics.Controls.Analysis;
using Infragistics.Controls.Charts;
using Infragistics.Portable.Components;
using Infragistics.Portable.Components.UI;
using Infragistics.Portable.Runtime;
using Infragistics.Portable;
using Infragistics.Portable.Charts;

using WinGeographicPolylineSeries = Infragistics.Win.DataVisualization.GeographicPolylineSeries;

namespace Infragistics.Controls.Maps
{
	/// <summary>
	/// A MapSeries which renders a collection of polylines.
	/// </summary>
	/// <remarks>
	/// <para class="body">
	/// The GeographicPolylineSeries defines a collection of polylines rendered to a 
	/// <see cref="XamGeographicMap"/> control.  You can bind the ItemsSource property to a 
	/// collection of data items.  The ShapeMemberPath is used to identify which member 
	/// of the data items contains the shape outlines (<see cref="Polyline"/> instances) 
	/// which are used to define the visible collection of line.  The Polyline will be  
	/// drawn using the Stroke, StrokeThickness, and StrokeDashArray properties.
	/// </para>
	/// </remarks>
	[WidgetModule("GeographicMap")]
	internal class GeographicPolylineSeries : GeographicShapeSeriesBase
	{
		#region Constructor

		/// <summary>
		/// Because the host base creates the inner series during construction, the
		/// ScatterPolylineSeries already exists by the time this constructor body runs.
		/// </summary>
		public GeographicPolylineSeries()
			: base()
		{
			this.DefaultStyleKey = typeof(GeographicPolylineSeries);
		}
		#endregion //Constructor

		#region Base class overrides

		#region CreateExternalObject

		internal override Win.DataVisualization.Series CreateExternalObject()
		{
			return new WinGeographicPolylineSeries(this);
		}
		#endregion //CreateExternalObject
	
		#region CreateView
		/// <summary>
		/// Creates a new instance of the view of the polyline series.
		/// </summary>
		protected override SeriesView CreateView()
		{
			return new GeographicPolylineSeriesView(this);
		}

		protected override internal void OnViewCreated(SeriesView view)
		{
			base.OnViewCreated(view);
			// A hard cast, so an overridden CreateView must return a GeographicPolylineSeriesView,
			// or this throws InvalidCastException.
			this.PolylineView = (GeographicPolylineSeriesView)view;
		}

		[TSSuppressSynthesizedInitializer]
		internal GeographicPolylineSeriesView PolylineView { get; set; }
		#endregion //CreateView

		#region PropertyUpdatedOverride

		internal const string ShapeStyleSelectorPropertyName = "ShapeStyleSelector";
		internal const string ShapeStylePropertyName = "ShapeStyle";

		/// <summary>
		/// The base handles its properties first. Only the two style names reach the polyline view,
		/// and PolylineView is expected to be set by then.
		/// </summary>
		protected override void PropertyUpdatedOverride(object sender, string propertyName, object oldValue, object newValue)
		{
			base.PropertyUpdatedOverride(sender, propertyName, oldValue, newValue);

			switch (propertyName)
			{
				case ShapeStyleSelectorPropertyName:
					this.PolylineView.ShapeStyleSelectorUpdated();
					break;
				case ShapeStylePropertyName:
					this.PolylineView.ShapeStyleUpdated();
					break;
			}
		}
		#endregion //PropertyUpdatedOverride

		#endregion //Base class overrides

		#region CreateSeries
		/// <summary>
		/// Polylines are drawn by a hosted ScatterPolylineSeries, which the host base wraps.
		/// </summary>
		protected override Series CreateSeries()
		{
			return new ScatterPolylineSeries();
		}
		#endregion //CreateSeries

		#region Properties
		#region Public Properties

		#region ShapeStyleSelector
		/// <summary>
		/// Identifies the <see cref="ShapeStyleSelector"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty ShapeStyleSelectorProperty = DependencyProperty.Register(ShapeStyleSelectorPropertyName, typeof(StyleSelector),
		  typeof(GeographicPolylineSeries),
		  new PropertyMetadata(null, (sender, e) =>
			  {
				  ((GeographicPolylineSeries)sender).RaisePropertyChanged(ShapeStyleSelectorPropertyName, e.OldValue, e.NewValue);
			  }));

		/// <summary>
		/// Gets/sets a callback which determines which polyline style to use based on the data item provided.
		/// </summary>
		/// <seealso cref="ShapeStyle"/>
		/// <remarks>
		/// <para class="body">
		/// Type: <see cref="Infragistics.Controls.Charts.StyleSelector"/>
		/// </para>
		/// <para class="body">
		/// Sets the ShapeStyleSelector to control which style is used by each individual polyline 
		/// in the geographic map. The value of the ShapeStyleSelector property
		/// represents a callback that will be used to determine which resource style to 
		/// use with each polyline.
		/// </para>
		/// <para class="body">
		/// When using a ShapeStyleSelector callback, the 
		/// return value is a Style object containing <see cref="System.Windows.Shapes.Shape.Fill"/>,
		/// <see cref="System.Windows.Shapes.Shape.Stroke"/>, <see cref="System.Windows.Shapes.Shape.StrokeDashArray"/>,
		/// and <see cref="System.Windows.Shapes.Shape.StrokeThickness"/> properties.
		/// </para>
		/// </remarks>
		[WFWidgetCategory("Behavior")]
		public StyleSelector ShapeStyleSelector
		{
			get { return (StyleSelector)this.GetValue(GeographicPolylineSeries.ShapeStyleSelectorProperty); }
			set { this.SetValue(GeographicPolylineSeries.ShapeStyleSelectorProperty, value); }
		}

		#endregion //ShapeStyleSelector
	
		#region ShapeStyle

		/// <summary>
		/// Identifies the <see cref="ShapeStyle"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty ShapeStyleProperty =
			DependencyProperty.Register(ShapeStylePropertyName, typeof(Style), typeof(GeographicPolylineSeries),
			new PropertyMetadata(null,
				(sender, e) =>
				{
					((GeographicPolylineSeries)sender).RaisePropertyChanged(ShapeStylePropertyName, e.OldValue, e.NewValue);
				}));

		/// <summary>
		/// Gets/sets the <see cref="Infragistics.Portable.Components.UI.Style"/> to apply to the polylines that are managed by the series.
		/// </summary>
		/// <remarks>
		/// <para class="body">
		/// Type: <see cref="Style"/>
		/// </para>
		/// <para class="body">
		/// Set this property to manage the look of the polylines that are rendered by the series.
		/// When the <see cref="ShapeStyleSelector"/> has been set, it's <see cref="StyleSelector.SelectStyle(object,FrameworkElement)"/> will
		/// be called for each polyline to customize the style.
		/// </para>
		/// <para class="body">
		/// The target type of the style should be set to the polyline type.
		/// </para>
		/// </remarks>
		[WFWidgetCategory("Appearance")]
		public Style ShapeStyle
		{
			get { return (Style)this.GetValue(GeographicPolylineSeries.ShapeStyleProperty); }
			set { this.SetValue(GeographicPolylineSeries.ShapeStyleProperty, value); }
		}
		#endregion // ShapeStyle

		#endregion //Public Properties
		#endregion //Properties	
	}
}
