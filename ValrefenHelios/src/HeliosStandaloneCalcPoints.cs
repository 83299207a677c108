/*
 * Passes display, daylight, annual weather and raytrace settings into the Helios wrapper, and
 * reads solar, sky dome and weather results back into Daylighting and this class's fields. A
 * raytrace runs in the background: StartRaytrace resets the shared Raytrace* fields and starts the
 * wrapper. Two one-shot timers drive the elapsed handlers below, which poll progress and refresh
 * the image until IsRaytraceComplete; CompleteRaytrace then raises the final event and clears that
 * state. Calc points are loaded from files in EnvironmentFolderPath, have zero-area regions
 * replaced, are calculated per definition inside an open meter, and their results are saved as
 * JSON. Calculation.ProgressState is stepped through each stage.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Timers;
using System.Drawing;

using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Core.Serialization;
using Valrefen.Graphics;
using Valrefen.Graphics.OpenGL;
using Valrefen.WeatherData;

namespace Valrefen.Helios;

public partial class HeliosStandalone
{
	/// <summary>
	/// Copies the display settings into the wrapper. Maximum luminance is converted to footcandles
	/// first, while maximum illuminance is passed through unchanged.
	/// </summary>
	private void SetDisplayParameters(DisplayParameters display)
	{
		Helios.HeliosWrapper.DisplayEnvironment = display.Environment;
		Helios.HeliosWrapper.DisplayColor = display.Color;
		Helios.HeliosWrapper.DisplayExposure = display.Exposure;
		Helios.HeliosWrapper.DisplayGamma = display.DisplayGamma;
		Helios.HeliosWrapper.DisplayCorelatedColorTemperature = display.ColorTemperature;
		Helios.HeliosWrapper.MaximumDisplayLuminance = ValrefenUnitConversion.ToFootcandles(display.MaximumLuminance);
		Helios.HeliosWrapper.MaximumDisplayIlluminance = display.MaximumIlluminance;
	}

	/// <summary>
	/// Copies interior and exterior maxima from EnvironmentStatistics into the display settings. A
	/// metric the user already chose is kept; only a default one is replaced.
	/// </summary>
	private void UpdateDisplayEnvironmentParameters(DisplayParameters display)
	{
		display.InteriorMaximumLuminance = EnvironmentStatistics.Luminance.InteriorMaximum;
		display.ExteriorMaximumLuminance = EnvironmentStatistics.Luminance.ExteriorMaximum;
		display.InteriorMaximumIlluminance = EnvironmentStatistics.Illuminance.InteriorMaximum;
		display.ExteriorMaximumIlluminance = EnvironmentStatistics.Illuminance.ExteriorMaximum;

		if (display.CalcPointsMetric == default)
		{
			// When the metrics collection is null or empty, FirstOrDefault yields default, so the
			// metric stays unset.
			display.CalcPointsMetric = CalcPointsResultsMetrics.EmptyIfNullValrefen().FirstOrDefault();
		}
	}

	/// <summary>
	/// Seeds locals from Daylighting and passes them by ref, so the wrapper can overwrite any of
	/// them. Every returned value except timeZone and daylightSavingTime is then written back.
	/// </summary>
	private void GetDaylightParameters()
	{
		double timeZone = 0;
		bool daylightSavingTime = false;
		double latitude = Daylighting.Site.Latitude;
		double longitude = Daylighting.Site.Longitude;
		double compassNorth = Daylighting.CompassNorth;
		int ordinalDate = Daylighting.OrdinalDate;
		int hour = Daylighting.Hour;
		int minute = Daylighting.Minute;
		HR_DaylightSkyCondition skyCondition = Daylighting.CalculateSkyCondition;
		double diffuseHorizontalIrradiance = Daylighting.PerezDiffuseHorizontalIrradiance;
		double directNormalIrradiance = Daylighting.PerezDirectNormalIrradiance;
		double zenithLuminance = Daylighting.MeasuredZenithLuminance;
		double dewpointTemperature = Daylighting.PerezDewpointTemperature;
		HR_Units units = Daylighting.Units;
		bool perezIlluminance = Daylighting.PerezIlluminance;

		Helios.HeliosWrapper.GetSolarParameters(ref latitude, ref longitude, ref compassNorth, ref ordinalDate, ref hour, ref minute, ref timeZone, ref daylightSavingTime, ref skyCondition, ref diffuseHorizontalIrradiance, ref directNormalIrradiance, ref zenithLuminance, ref dewpointTemperature, ref units, ref perezIlluminance);

		Daylighting.Site.Latitude = latitude;
		Daylighting.Site.Longitude = longitude;
		Daylighting.CompassNorth = compassNorth;
		Daylighting.OrdinalDate = ordinalDate;
		Daylighting.Hour = hour;
		Daylighting.Minute = minute;
		Daylighting.CalculateSkyCondition = skyCondition;
		Daylighting.PerezDiffuseHorizontalIrradiance = diffuseHorizontalIrradiance;
		Daylighting.PerezDirectNormalIrradiance = directNormalIrradiance;
		Daylighting.MeasuredZenithLuminance = zenithLuminance;
		Daylighting.PerezDewpointTemperature = dewpointTemperature;
		Daylighting.Units = units;
		Daylighting.PerezIlluminance = perezIlluminance;
		Daylighting.SkyZenithLuminance = Helios.HeliosWrapper.SkyZenithLuminance;

		// Same read-back pattern for the sky dome. The current values are sent in and replaced by
		// whatever the wrapper returns.
		Vector3 skyDomeCenter = Daylighting.SkyDomeCenter;
		double skyDomeRadius = Daylighting.SkyDomeRadius;
		Helios.HeliosWrapper.GetSkyDome(ref skyDomeCenter, ref skyDomeRadius);
		Daylighting.SkyDomeCenter = skyDomeCenter;
		Daylighting.SkyDomeRadius = skyDomeRadius;

		// Solar position is read last, after the solar parameters above have been refreshed.
		double solarAltitudeAngle = Daylighting.SolarAltitudeAngle;
		double solarAzimuthAngle = Daylighting.SolarAzimuthAngle;
		Helios.HeliosWrapper.GetSolarPosition(ref solarAltitudeAngle, ref solarAzimuthAngle);
		Daylighting.SolarAltitudeAngle = solarAltitudeAngle;
		Daylighting.SolarAzimuthAngle = solarAzimuthAngle;
	}

	/// <summary>
	/// Places the sky dome at the environment's center, lowered to its minimum Z. The radius is the
	/// length of the extents scaled by SkyDomeRadiusFactor; for example, extents (30, 40, 0) give
	/// 50, and a factor of 2 gives a radius of 100.
	/// </summary>
	private void SetDaylightParameters()
	{
		Daylighting.SkyDomeCenter = EnvironmentStatistics.Center.WithZ(EnvironmentStatistics.Minimum.Z);
		Daylighting.SkyDomeRadius = EnvironmentStatistics.Extents.Magnitude() * Daylighting.SkyDomeRadiusFactor;
		Helios.HeliosWrapper.SetSkyDome(Daylighting.SkyDomeCenter, Daylighting.SkyDomeRadius);

		// The annual path needs all three flags. Otherwise a single moment is described by date,
		// time and sky condition.
		if (Daylighting.DaylightEnabled && Daylighting.AnnualDaylightEnabled && AnnualDaylightCapable)
		{
			Helios.HeliosWrapper.SetAnnualDaylightParameters(Daylighting.Site.Latitude, Daylighting.Site.Longitude, Daylighting.CompassNorth, Daylighting.TimeZone, Daylighting.Units);
			// The no-station exception is thrown before that method's try block, so it propagates
			// out of this method.
			SetAnnualDaylightWeatherData(Daylighting.PerezWeatherStation);
		}
		else
		{
			// The wrapper's return value records whether the sun is above the horizon at this
			// moment.
			Daylighting.SolarDiscAboveHorizon = Helios.HeliosWrapper.SetSolarParameters(Daylighting.Site.Latitude, Daylighting.Site.Longitude, Daylighting.CompassNorth, Daylighting.OrdinalDate, Daylighting.Hour, Daylighting.Minute, Daylighting.TimeZone, Daylighting.DaylightSavingTime, Daylighting.CalculateSkyCondition, Daylighting.PerezDiffuseHorizontal, Daylighting.PerezDirectNormal, Daylighting.MeasuredZenithLuminance, Daylighting.PerezDewpointTemperature, Daylighting.Units, Daylighting.PerezCalculateBasedOnIlluminanceData);

			// When date and time are all zero, the stored altitude and azimuth angles are applied
			// directly instead of a position derived from the date.
			if (Daylighting.OrdinalDate == 0 && Daylighting.Hour == 0 && Daylighting.Minute == 0)
			{
				Helios.HeliosWrapper.SetSolarPosition(Daylighting.SolarAltitudeAngle, Daylighting.SolarAzimuthAngle);
			}
		}

		// The second argument is the inverse of ElectricEnabled. The last argument uses the same
		// combined annual condition as the branch above.
		Helios.HeliosWrapper.EnableDaylight(Daylighting.DaylightEnabled, !Daylighting.ElectricEnabled, Daylighting.SkylightColorEnabled, Daylighting.FastApproximateSkylightEnabled, Daylighting.AnnualDaylightEnabled && AnnualDaylightCapable);
	}

	/// <summary>
	/// Rebuilds the cached weather list and the sample-to-index lookup from what the wrapper now
	/// holds. If two records share a sample, the later index wins in the lookup.
	/// </summary>
	private void GetAnnualDaylightWeatherData()
	{
		int stationId = 0;
		int recordCount = 0;
		Helios.HeliosWrapper.GetWeatherData(ref stationId, ref recordCount);

		AnnualDaylightWeatherStationId = stationId;
		AnnualWeatherData = new List<Valrefen.WeatherData.WeatherData>();
		AnnualWeatherDataIndexLookup = new Dictionary<DaylightSample, int>();

		for (var index = 0; index < recordCount; index++)
		{
			var record = GetAnnualDaylightWeatherDataRecord(index);
			AnnualWeatherData.Add(record);
			AnnualWeatherDataIndexLookup[record.DaylightingSample] = index;
		}
	}

	/// <summary>
	/// Fields start at a fresh record's defaults and are filled by the wrapper. Hour and minute are
	/// each reduced by one before building the DaylightSample, which undoes the +1 added to the
	/// hour when uploading. For example, a wrapper hour of 13 becomes sample hour 12. The date and
	/// time fields are then replaced with the sample's own Value.
	/// </summary>
	private Valrefen.WeatherData.WeatherData GetAnnualDaylightWeatherDataRecord(int index)
	{
		var record = new Valrefen.WeatherData.WeatherData();
		int day = record.Day;
		int hour = record.Hour;
		int minute = record.Minute;
		double dewPointTemperature = record.DewPointTemperature;
		double diffuseHorizontalIrradiance = record.DiffuseHorizontalIrradiance;
		double directNormalIrradiance = record.DirectNormalIrradiance;

		Helios.HeliosWrapper.GetWeatherRecord(index, ref day, ref hour, ref minute, ref dewPointTemperature, ref diffuseHorizontalIrradiance, ref directNormalIrradiance);

		record.Day = day;
		record.Hour = hour;
		record.Minute = minute;
		record.DewPointTemperature = dewPointTemperature;
		record.DiffuseHorizontalIrradiance = diffuseHorizontalIrradiance;
		record.DirectNormalIrradiance = directNormalIrradiance;

		var sample = new DaylightSample(record.Day, record.Hour - 1, record.Minute - 1);
		record.Year = sample.Value.Year;
		record.Month = sample.Value.Month;
		record.Day = sample.Value.Day;
		record.Hour = sample.Value.Hour;
		record.Minute = sample.Value.Minute;
		return record;
	}

	/// <summary>
	/// Uploads a station's valid, ordered daylighting records as two 3-by-count arrays. Time rows
	/// are day of year, hour plus one and a constant 31; value rows are dew point, diffuse
	/// horizontal and direct normal irradiance as floats. Reading back through
	/// GetAnnualDaylightWeatherData updates AnnualDaylightWeatherStationId, which the early return
	/// checks on the next call. Failures during the upload are logged, not rethrown.
	/// </summary>
	private void SetAnnualDaylightWeatherData(WeatherStation station)
	{
		if (station.Index <= 0)
		{
			throw new InvalidOperationException("No weather station assigned.  Cannot perform annual daylight analysis without a weather station.");
		}

		// The station is already loaded in the wrapper, so the upload is skipped.
		if (AnnualDaylightWeatherStationId == station.Index)
		{
			return;
		}

		// Both start at zero so the finally block can run even if conversion never happened.
		nint timeArray = 0;
		nint valueArray = 0;
		try
		{
			// A station without loaded records is fetched again from WeatherDb before its data is
			// used.
			if (station.WeatherData.IsNullOrEmptyValrefen())
			{
				station = WeatherDb.GetStation(station.Index, true);
			}

			var weatherData = station.ValidOrderedDaylightingWeatherData;
			var count = weatherData.Count;
			var times = new int[3, count];
			var values = new float[3, count];

			for (var index = 0; index < count; index++)
			{
				var record = weatherData[index];
				var sample = record.DaylightingSample;
				times[0, index] = sample.TimeValue(TimeType.DayOfYear);
				// Shifted up by one here; GetAnnualDaylightWeatherDataRecord subtracts the one
				// again. Hour-of-day 0 is sent as 1.
				times[1, index] = sample.TimeValue(TimeType.HourOfDay) + 1;
				times[2, index] = 31;
				values[0, index] = (float)record.DewPointTemperature;
				values[1, index] = (float)record.DiffuseHorizontalIrradiance;
				values[2, index] = (float)record.DirectNormalIrradiance;
			}

			timeArray = HeliosSafeArray.ConvertToSafeArray(times);
			valueArray = HeliosSafeArray.ConvertToSafeArray(values);
			Helios.HeliosWrapper.SetWeatherData(station.Index, timeArray, valueArray);

			GetAnnualDaylightWeatherData();
		}
		catch (Exception ex)
		{
			ex.Log("Could not set weather data for:  " + station.Name + ".");
		}
		finally
		{
			// Runs on success and on failure, so the unmanaged arrays built above are released in
			// both cases.
			HeliosSafeArray.DestroySafeArray(timeArray);
			HeliosSafeArray.DestroySafeArray(valueArray);
		}
	}

	/// <summary>
	/// Does nothing until a station is loaded or when the sample is null. A sample missing from the
	/// lookup gives index -1 and clears AnnualDaylightSample. SetWeatherRecord is evaluated first
	/// in the condition, so the wrapper receives even -1. The virtual meter is recalculated only
	/// when the wrapper accepts the record, the index is valid, the calculation is complete and
	/// auto-calc is on.
	/// </summary>
	private void SetAnnualDaylightSample(DaylightSample sample)
	{
		if (AnnualDaylightWeatherStationId <= 0)
			return;

		if (sample is null)
			return;

		var index = AnnualWeatherDataIndexLookup.GetValueOrDefaultValrefen(sample, -1);
		if (index >= 0)
		{
			// Stores the cached record's sample instance rather than the argument.
			AnnualDaylightSample = AnnualWeatherData[index].DaylightingSample;
		}
		else
		{
			AnnualDaylightSample = null;
		}

		if (Helios.HeliosWrapper.SetWeatherRecord(index) && index >= 0 && Calculation.ProgressState == CalculationProgressState.Complete && AnnualDaylightVirtualMeterAutoCalc)
		{
			CalculateAnnualDaylightVirtualMeter(sample);
		}
	}

	/// <summary>
	/// Keeps input order and drops samples missing from the results lookup or flagged invalid. The
	/// survivors are mapped to the results' own sample instances. The query is lazy, so it runs
	/// when enumerated, against the results object captured here.
	/// </summary>
	public IEnumerable<DaylightSample> GetValidAnnualDaylightAnimationSamples(IEnumerable<DaylightSample> samples)
	{
		var data = AnnualDaylightElementMeterResults;
		return samples
			.Select(s => data.SampleIndexLookup.GetValueOrDefaultValrefen(s, -1))
			.Where(i => i >= 0)
			.Where(i => data.SampleIsValid[i])
			.Select(i => data.Samples[i]);
	}

	/// <summary>
	/// Resets the shared progress fields, allocates the result buffer and pushes the settings. It
	/// then raises RaytraceStarting, whose handlers may set RaytraceCancel to abort with null
	/// before rendering begins. Any exception is logged and null is returned.
	/// </summary>
	public RaytraceResult StartRaytrace(Viewport viewport, Viewpoint viewpoint, Color4 backgroundColor)
	{
		try
		{
			var imageSize = CalculateImageSize(viewport);
			RaytraceScanLinesCount = imageSize.Height;
			RaytraceScanLinesProcessed = 0;
			RaytraceLastScanLineProcessed = 0;
			RaytraceRaysProcessed = 0;
			RaytraceCancel = false;
			RaytraceResult = new RaytraceResult(imageSize, backgroundColor);

			SetRaytraceParameters(ref imageSize, viewpoint);

			RaytraceStarting?.Invoke();
			if (RaytraceCancel)
				return null;

			RaytraceTimer = Stopwatch.StartNew();

			// AutoReset is false, so each tick runs once and its handler restarts the timer, which
			// keeps ticks from overlapping. The synchronizing object marshals the callbacks onto
			// its thread.
			RaytraceProgressUpdateTimer = new System.Timers.Timer
			{
				SynchronizingObject = ThreadSyncronizingObject,
				Interval = 10,
				AutoReset = false,
			};

			RaytraceDisplayUpdateTimer = new System.Timers.Timer
			{
				SynchronizingObject = ThreadSyncronizingObject,
				Interval = 1000,
				AutoReset = false,
			};

			// A full refresh first shows the background color before any scan lines arrive.
			UpdateRaytraceDisplay(true);

			Process.GetCurrentProcess().PriorityClass = ProcessPriorityClass.BelowNormal;
			// Stopping first ends any raytrace still running before the new one writes to these
			// buffers.
			Helios.HeliosWrapper.StopRaytrace();
			Helios.HeliosWrapper.StartRaytrace(RaytraceResult.RgbPointer, RaytraceResult.HdrPointer);

			RaytraceProgressUpdateTimer.Start();
			RaytraceDisplayUpdateTimer.Start();

			return RaytraceResult;
		}
		catch (Exception ex)
		{
			ex.Log("Could Not raytrace image.");
			return null;
		}
	}

	/// <summary>
	/// If both settings are zero, the viewport's original size is used. If one is zero, it is
	/// derived from the aspect ratio: height 600 at ratio 1.5 gives 900 by 600, and width 800 at
	/// ratio 1.6 gives 800 by 500. Fisheye then squares the image to the smaller side, so 900 by
	/// 600 becomes 600 by 600.
	/// </summary>
	private Size CalculateImageSize(Viewport viewport)
	{
		Vector2 size;
		if (Raytracing.Width == 0 && Raytracing.Height == 0)
		{
			size = viewport.OriginalSize;
		}
		else if (Raytracing.Width == 0)
		{
			size = new Vector2(Raytracing.Height * viewport.OriginalAspectRatio, Raytracing.Height);
		}
		else if (Raytracing.Height == 0)
		{
			size = new Vector2(Raytracing.Width, Raytracing.Width / viewport.OriginalAspectRatio);
		}
		else
		{
			size = new Vector2(Raytracing.Width, Raytracing.Height);
		}

		if (Raytracing.FisheyeEnabled)
		{
			size = new Vector2(size.MinimumValue(), size.MinimumValue());
		}

		return size.ToDrawingSize();
	}

	private void SetRaytraceParameters(ref Size imageSize, Viewpoint viewpoint)
	{
		Helios.HeliosWrapper.RaytraceBitmapParameters = imageSize;
		Helios.HeliosWrapper.RaytraceViewpoint = viewpoint;
		Helios.HeliosWrapper.SetRaytraceParameters(Raytracing.DirectIlluminationEnabled, Raytracing.SoftShadowsEnabled, Raytracing.TexturesEnabled, Raytracing.MultiprocessingEnabled, Raytracing.SkyDomeEnabled, Raytracing.GlossinessEnabled, Raytracing.AntiAliasingLevel, Raytracing.MaximumBouncesCount, Raytracing.FisheyeAngle, Raytracing.FisheyeEnabled);
		Helios.HeliosWrapper.SetRaytraceToneMappingParameters(Raytracing.ToneMappingEnabled, Raytracing.ToneMappingCompression);
	}

	/// <summary>
	/// Polls the wrapper and reports progress. The timer is restarted only while unfinished, so
	/// completion or cancel ends the polling loop.
	/// </summary>
	private void RaytraceUpdateTimer_Elapsed(object sender, ElapsedEventArgs e)
	{
		GetRaytraceProgress();
		UpdateRaytraceProgress();

		if (IsRaytraceComplete())
		{
			CompleteRaytrace();
			return;
		}

		RaytraceProgressUpdateTimer.Start();
	}

	/// <summary>
	/// Stops refreshing once complete; the final full refresh is left to CompleteRaytrace.
	/// </summary>
	private void RaytraceDisplayUpdateTimer_Elapsed(object sender, ElapsedEventArgs e)
	{
		if (!IsRaytraceComplete())
		{
			UpdateRaytraceDisplay(false);
			RaytraceDisplayUpdateTimer.Start();
		}
	}

	/// <summary>
	/// A cancel counts as complete so both timer loops wind down.
	/// </summary>
	private bool IsRaytraceComplete()
	{
		if (RaytraceCancel)
			return true;

		return RaytraceScanLinesProcessed == RaytraceScanLinesCount;
	}

	/// <summary>
	/// Writes straight into the shared counter fields by ref.
	/// </summary>
	private void GetRaytraceProgress()
	{
		Helios.HeliosWrapper.GetRaytraceProgress(ref RaytraceScanLinesProcessed, ref RaytraceRaysProcessed);
	}

	private void UpdateRaytraceProgress()
	{
		// Fraction of scan lines done; for example, 300 of 600 reports 0.5.
		var progress = (double)RaytraceScanLinesProcessed / RaytraceScanLinesCount;
		RaytraceProgress?.Invoke(progress, RaytraceRaysProcessed, RaytraceTimer.Elapsed);
	}

	private void UpdateRaytraceDisplay(bool updateEntireImage)
	{
		if (updateEntireImage)
		{
			RaytraceResult.UpdateRgbImage(0, RaytraceScanLinesCount - 1);
		}
		else
		{
			RaytraceResult.UpdateRgbImage(RaytraceLastScanLineProcessed, RaytraceScanLinesProcessed - 1);
		}

		RaytraceDisplay?.Invoke();
		RaytraceLastScanLineProcessed = RaytraceScanLinesProcessed;
	}

	/// <summary>
	/// Sends the final progress and a full refresh before raising the event, while RaytraceResult
	/// is still set for the handlers to read. All raytrace state is cleared afterward, and process
	/// priority is restored.
	/// </summary>
	private void CompleteRaytrace()
	{
		RaytraceTimer.Stop();
		UpdateRaytraceProgress();
		UpdateRaytraceDisplay(true);

		if (RaytraceCancel)
		{
			RaytraceCanceled?.Invoke();
		}
		else
		{
			RaytraceComplete?.Invoke();
		}

		RaytraceTimer = null;
		RaytraceScanLinesCount = 0;
		RaytraceScanLinesProcessed = 0;
		RaytraceLastScanLineProcessed = 0;
		RaytraceRaysProcessed = 0;
		RaytraceCancel = false;
		RaytraceResult = null;
		RaytraceProgressUpdateTimer = null;
		RaytraceDisplayUpdateTimer = null;

		Helios.HeliosWrapper.StopRaytrace();
		Process.GetCurrentProcess().PriorityClass = ProcessPriorityClass.Normal;
	}

	/// <summary>
	/// Only stops the wrapper and sets the flag. The next progress tick sees it through
	/// IsRaytraceComplete and runs CompleteRaytrace, which raises RaytraceCanceled.
	/// </summary>
	public void CancelRaytrace()
	{
		Helios.HeliosWrapper.StopRaytrace();
		RaytraceCancel = true;
		Process.GetCurrentProcess().PriorityClass = ProcessPriorityClass.Normal;
	}

	/// <summary>
	/// Definitions and series are always reloaded, and definitions are rebuilt by
	/// ValidateRegionGeometry. Results are loaded only when asked; otherwise the renderer and
	/// metrics are cleared, but CalcPointsResults is left as it was.
	/// </summary>
	private void LoadCalcPoints(bool loadResults)
	{
		Calculation.ProgressState = CalculationProgressState.CalcPointsLoading;

		var definitionsSerializer = new ValrefenDataContractSerializer<DefinitionGroup>();
		CalcPointsDefinitions = definitionsSerializer.LoadFile(Path.Combine(EnvironmentFolderPath, CalcPointsDefinitionsFileName)).DataObject;

		var seriesSerializer = new ValrefenDataContractSerializer<SeriesGroup>();
		CalcPointsSeries = seriesSerializer.LoadFile(Path.Combine(EnvironmentFolderPath, CalcPointsSeriesFileName)).DataObject;

		CalcPointsDefinitions = ValidateRegionGeometry(CalcPointsDefinitions, CalcPointsSeries);

		if (loadResults)
		{
			var resultsSerializer = new ValrefenDataContractSerializer<ResultGroup>();
			CalcPointsResults = resultsSerializer.LoadFile(Path.Combine(EnvironmentFolderPath, CalcPointsResultsFileName)).DataObject;

			CalcPointsResultsMetrics = GetResultsMetrics(CalcPointsResults?.Results);
		}
		else
		{
			CalcPointsRenderer = null;
			CalcPointsResultsMetrics = null;
		}

		Calculation.ProgressState = CalculationProgressState.CalcPointsLoaded;
		CalcPointsLoaded?.Invoke();
	}

	/// <summary>
	/// Walks the series, not the definitions, so the new group has one entry per series, in series
	/// order. A definition shared by several series is repeated, and a definition with no series is
	/// dropped. CalculateDefinitions later removes repeats by Id.
	/// </summary>
	private DefinitionGroup ValidateRegionGeometry(DefinitionGroup definitions, SeriesGroup series)
	{
		var validDefinitions = new List<Definition>();

		// Make sure all regions have positive area.
		foreach (var seriesGroup in series.Series)
		{
			var definition = definitions.FindDefinition(seriesGroup.DefinitionId);

			if (definition is SimpleDefinition simpleDefinition)
			{
				validDefinitions.Add(ValidateRegionGeometry(simpleDefinition, seriesGroup));
			}
			else
			{
				validDefinitions.Add(definition);
			}
		}

		return new DefinitionGroup(validDefinitions);
	}

	/// <summary>
	/// Replace any region without an area, with a Bounding Box region for the entire series.
	/// </summary>
	private SimpleDefinition ValidateRegionGeometry(SimpleDefinition definition, Series series)
	{
		var regions = new List<Region3>();
		foreach (var region in definition.Geometry.Regions)
		{
			// Each zero-area region is swapped for the series' bounding region, so the region
			// count and order stay the same.
			if (region.HasZeroArea())
			{
				regions.Add(series.GetBoundingRegion());
			}
			else
			{
				regions.Add(region);
			}
		}
		return definition.WithGeometry(definition.Geometry.WithRegions(regions.ToImmutableArray()));
	}

	/// <summary>
	/// Results are always written in JSON mode, tagged with the assembly version. A non-null
	/// CalcPointsResultsFileNameOverride replaces the default file name.
	/// </summary>
	private void SaveCalcPoints()
	{
		Calculation.ProgressState = CalculationProgressState.CalcPointSaving;

		var serializer = new ValrefenDataContractSerializer<ResultGroup>
		{
			SerializationMode = Mode.JsonDotNetJson,
		};
		var fileName = CalcPointsResultsFileNameOverride ?? CalcPointsResultsFileName;
		serializer.SaveFile(AssemblyData.AssemblyVersion, CalcPointsResults, Path.Combine(EnvironmentFolderPath, fileName));

		Calculation.ProgressState = CalculationProgressState.CalcPointSaved;
		CalcPointsSaved?.Invoke();
	}

	/// <summary>
	/// A null Calculation is logged and left without any state change. Otherwise results are
	/// cleared first, so any early exit leaves them null. The finally block always sets the
	/// Updating state and raises CalcPointsCalculated, even on an early return or an exception; an
	/// exception still propagates.
	/// </summary>
	public void CalculateCalcPoints()
	{
		if (Calculation == null)
		{
			"HeliosStandalone.CalculateCalcPoints: Calculation object is null, exiting".Log();
			return;
		}

		try
		{
			Calculation.ProgressState = CalculationProgressState.CalcPointsCalculating;
			CalcPointsResults = null;

			if (Calculation.CalcPointsCanceled) { $"HeliosStandalone.CalculateCalcPoints: Calc points canceled".Log(); return; }

			if (CalcPointsDefinitions == null) { $"HeliosStandalone.CalculateCalcPoints: CalcPointsDefinitions is null, exiting".Log(); return; }
			if (CalcPointsDefinitions.Definitions.IsNullOrEmptyValrefen()) { $"HeliosStandalone.CalculateCalcPoints: CalcPointsDefinitions.Definitions is empty, exiting".Log(); return; }
			if (CalcPointsSeries == null) { $"HeliosStandalone.CalculateCalcPoints: CalcPointsSeries is null, exiting".Log(); return; }
			if (CalcPointsSeries.Series.IsNullOrEmptyValrefen()) { $"HeliosStandalone.CalculateCalcPoints: CalcPointsSeries.Series is empty, exiting".Log(); return; }

			Calculation.CalcValuesCalculated = 0;
			Calculation.CalcPointsCount = CalcPointsSeries.Series.Sum(series => series.CalcPointsCount);
			// One value per metric flag per point. A series of 100 points with 2 flags plus one of
			// 50 points with 3 flags gives 150 points and 350 values.
			Calculation.CalcValuesCount = CalcPointsSeries.Series.Sum(series => series.CalcPointsCount * series.Metrics.GetEnumFlags().Count());

			CalcPointsResults = CalculateCalcPoints(CalcPointsDefinitions, CalcPointsSeries);
			CalcPointsResultsMetrics = GetResultsMetrics(CalcPointsResults?.Results);
		}
		finally
		{
			Calculation.ProgressState = CalculationProgressState.CalcPointsUpdating;
			CalcPointsCalculated?.Invoke();
		}
	}

	/// <summary>
	/// The meter is closed in finally, so it is released even when a definition throws.
	/// </summary>
	private ResultGroup CalculateCalcPoints(DefinitionGroup definitions, SeriesGroup seriesGroup)
	{
		try
		{
			Helios.HeliosWrapper.OpenMeter(false);
			Helios.HeliosWrapper.SetMeterParameters(1, false);

			return CalculateDefinitions(definitions, seriesGroup);
		}
		finally
		{
			Helios.HeliosWrapper.CloseMeter();
		}
	}

	/// <summary>
	/// Definitions are deduplicated by Id, keeping the first, and filtered by layer when
	/// CalcPointsLayerId is set. A definition without series gets an empty sequence from the
	/// lookup. If the calculation was canceled, all partial results are discarded and null is
	/// returned.
	/// </summary>
	private ResultGroup CalculateDefinitions(DefinitionGroup definitions, SeriesGroup seriesGroup)
	{
		var groupedSeries = seriesGroup.Series.ToLookup(g => g.DefinitionId);
		var seriesResults = new List<SeriesResult>();
		foreach (var definition in definitions.Definitions.DistinctBy(d => d.Id).ToList())
		{
			if ((CalcPointsLayerId != null) && (!definition.Layers.Contains(CalcPointsLayerId)))
				continue;

			var series = groupedSeries[definition.Id];
			var seriesResult = CalculateDefinition(definition, series);

			seriesResults.AddValrefen(seriesResult);
		}

		return Calculation.CalculationCanceled
			? null
			: new ResultGroup(seriesResults);
	}
}
