/*
 * Wraps an inner series, created once by the subclass in the constructor, and presents it to a map
 * viewer as one geographic series. Most queries (points of interest, axes, item lookup, hit
 * testing, alternate-view rendering) are passed straight to the hosted series. Rendering, style
 * updates, coercion methods and visual-data export run on both this series and the hosted one.
 * Viewer, sync link, index and several display properties are pushed to the hosted series or its
 * host view as they change. The hosted series is also shown or collapsed as the viewer's window
 * width crosses VisibleFromScale.
 */
using Infragistics;
using Infragistics.Controls.Analysis;
using Infragistics.Controls.Charts;
using Infragistics.Portable.Components;
using Infragistics.Portable.Charts.VisualData;
using Infragistics.Portable.Components.UI;
using Infragistics.Portable.Runtime;
using Infragistics.Portable;
using Infragistics.Portable.Charts;
using System;
using System.Collections.Generic;
using Infragistics.Controls;

namespace Infragistics.Controls.Maps
{
	internal abstract class GeographicMapSeriesHost : Series
	{
		Series _hostedSeries;

		#region Constructor

		public GeographicMapSeriesHost() : base()
		{
			// CreateSeries runs in the base constructor chain, before any derived field
			// initializers have run, so an override must not rely on them.
			this.HostedSeries = CreateSeries();
		}

		protected abstract Series CreateSeries();
		#endregion //Constructor

		#region Base class overrides

		public override bool IsGeographic
		{
			get { return true; }
		}

		public override bool GetVisiblePointsOfInterest(List<SeriesPointOfInterest> points, bool useValueAsLabel, int labelPrecision)
		{
			return this.HostedSeries.GetVisiblePointsOfInterest(points, useValueAsLabel, labelPrecision);
		}


		public override Infragistics.Controls.Charts.Axis[] GetAxes()
		{
			return this.HostedSeries.GetAxes();
		}

		protected internal override Series ResolveHostedSeries()
		{
			return this.HostedSeries;
		}

		protected internal Series HostedSeries 
		{ 
			get { return _hostedSeries; }
			private set
			{
				// Assignments of the same instance are ignored, so OnHostedSeriesUpdated runs only
				// when the reference actually changes.
				if (this.HostedSeries != value)
				{
					_hostedSeries = value;
					this.OnHostedSeriesUpdated();
				}
			}
		}

		/// <summary>
		/// This dereferences HostView, so the view must already have been created and captured by
		/// OnViewCreated before the first assignment to HostedSeries.
		/// </summary>
		protected virtual void OnHostedSeriesUpdated()
		{
			this.DisableCursorEventsForSeries(this.HostedSeries);

			this.HostView.OnHostedSeriesUpdated();
		}

		public override object GetItem(Point world)
		{
			return base.GetSeriesItem(this.HostedSeries, world);
		}

		#endregion //Base class overrides

		#region View
		protected override SeriesView CreateView()
		{
			return new HostSeriesView(this);
		}

		protected override internal void OnViewCreated(SeriesView view)
		{
			base.OnViewCreated(view);
			// This is null if the view returned by CreateView is not a HostSeriesView. In that
			// case, the HostView calls in PropertyUpdatedOverride would throw.
			this.HostView = view as HostSeriesView;
		}

		[TSSuppressSynthesizedInitializer]
		internal HostSeriesView HostView { get; set; }
		#endregion //View	

		#region VisibleFromScale

		/// <summary>
		/// The scale by which this series becomes visible
		/// </summary>
		public static readonly DependencyProperty VisibleFromScaleProperty =
			DependencyProperty.Register("VisibleFromScale", typeof(double), typeof(GeographicMapSeriesHost),
				new PropertyMetadata(1.0d, (sender, e) =>
				{
					((GeographicMapSeriesHost)sender).RaisePropertyChanged("VisibleFromScale", e.OldValue, e.NewValue);
				}));

		[WidgetDefaultNumber(1.0)]
		[WFWidgetCategory("Behavior")]
		public double VisibleFromScale
		{
			get { return (double)this.GetValue(VisibleFromScaleProperty); }
			set { this.SetValue(VisibleFromScaleProperty, value); }
		}
		#endregion //VisibleFromScale

		#region Property Updated

		private const string VisibleFromScalePropertyName = "VisibleFromScale";

		protected override void PropertyUpdatedOverride(object sender, string propertyName, object oldValue, object newValue)
		{
			base.PropertyUpdatedOverride(sender, propertyName, oldValue, newValue);

			switch (propertyName)
			{
				case "SeriesViewer":
					this.HostedSeries.SeriesViewer = this.SeriesViewer;
					if (oldValue != null) (oldValue as Infragistics.Controls.SeriesViewer).RemoveSeries(HostedSeries);
					// The hosted series is moved out of the old viewer and attached to the new
					// one. The viewport and index are then copied, and the hosted series'
					// UniqueIndex is copied back so both report the same identity.
					if (newValue != null) this.SeriesViewer.AttachSeries(this.HostedSeries);
					this.HostedSeries.ProvideViewport(this.Viewport);
					this.HostedSeries.Index = this.Index;
					this.ForceIndexUpdate(this.HostedSeries);
					this.UniqueIndex = this.HostedSeries.UniqueIndex;

					// The handler is moved from the old viewer to the new one. Without this, the
					// old viewer would keep toggling the hosted series' visibility after it has
					// been detached.
					Infragistics.Controls.SeriesViewer oldViewer = oldValue as Infragistics.Controls.SeriesViewer;
					if (oldViewer != null)
						oldViewer.ActualWindowRectChanged -= new Infragistics.Portable.RectChangedEventHandler(SeriesViewer_ActualWindowRectChanged);
					if (this.SeriesViewer != null)
						this.SeriesViewer.ActualWindowRectChanged += new Infragistics.Portable.RectChangedEventHandler(SeriesViewer_ActualWindowRectChanged);

					this.ApplyVisibleFromScale();
					break;
				case "SyncLink":
					this.HostedSeries.SyncLink = this.SyncLink;
					break;
				case VisibleFromScalePropertyName:
					this.ApplyVisibleFromScale();
					break;
				case "Index":
					this.HostedSeries.Index = this.Index;
					break;
				case "ItemsSource":
					this.HostView.OnItemsSourceUpdated();
					break;
				case "Resolution":
					this.HostView.OnResolutionUpdated();
					break;
				case "TransitionDuration":
					this.HostView.OnTransitionDurationUpdated();
					break;
				case "Opacity":
					this.HostView.OnOpacityUpdated();
					break;
			}
		}

		/// <summary>
		/// This does nothing until both a viewer and a hosted series exist. For that reason, it is
		/// called again when the viewer is set.
		/// </summary>
		private void ApplyVisibleFromScale()
		{
			if (SeriesViewer == null || HostedSeries == null)
				return;

			// The hosted series is collapsed while the viewer's window is wider than the
			// threshold. For example, with VisibleFromScale = 0.25, a window width of 0.5
			// collapses it and a width of 0.2 shows it. A width exactly equal to 0.25 also shows
			// it, because the comparison is strict.
			if (SeriesViewer.ActualWindowRect.Width > VisibleFromScale)
				HostedSeries.Visibility = Portable.Components.UI.Visibility.Collapsed;
			else
				HostedSeries.Visibility = Portable.Components.UI.Visibility.Visible;
		}

		private void SeriesViewer_ActualWindowRectChanged(object sender, RectChangedEventArgs e)
		{
			this.ApplyVisibleFromScale();
		}
		#endregion //Property Updated	
	
		#region Render

		public override void RenderSeries(bool animate)
		{
			base.RenderSeries(animate);
			if (HostedSeries != null)
				HostedSeries.RenderSeries(animate);
		}
		#endregion //Render
	
		#region Hit Testing

		#region RenderAlternateView
		public override void RenderAlternateView(Rect viewportRect, Rect windowRect, RenderSurface surface, string viewIdentifier, double effectiveScalingRatio)
		{
			if (HostedSeries != null)
				HostedSeries.RenderAlternateView(viewportRect, windowRect, surface, viewIdentifier, effectiveScalingRatio);
		} 

		#endregion

		public override DataContext GetHitDataContext(Portable.Point position, bool isFinger)
		{
			return HostedSeries.GetHitDataContext(position, isFinger);
		}
		#endregion //Hit Testing	

		#region StyleUpdated
		public override void StyleUpdated()
		{
			base.StyleUpdated();
			HostedSeries.StyleUpdated();
		}
		#endregion //StyleUpdated

		#region PropertiesImportedFromBase
		public override object CoercionMethods
		{
			get { return _coercionMethods; }
			// The value is stored here and also forwarded, so the hosted series uses the same
			// coercion methods as its host.
			set
			{
				_coercionMethods = value;
				HostedSeries.CoercionMethods = value;
			}
		}
		#endregion //PropertiesImportedFromBase	

		protected override void ExportVisualDataOverride(object svd)
		{
			// The base data is exported first. The hosted series' exported data is then copied
			// into the same object.
			base.ExportVisualDataOverride(svd);

			if (this.HostedSeries != null)
			{
				SeriesVisualData hostedSeriesRawData = this.HostedSeries.ExportVisualData();
				this.CopyVisualData(svd, hostedSeriesRawData);
			}
		}
	}
}
