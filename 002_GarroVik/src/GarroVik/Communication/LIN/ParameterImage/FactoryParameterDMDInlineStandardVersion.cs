/*
 * Defines the factory parameter layouts of the DMDinline device, one per firmware version, on top
 * of the FactoryParameterDMS base. The constructor first runs a lazy pass, then calls Init. The
 * Version overload builds the full definitions for a single version on demand. In lazy mode the
 * 2.0.0 builder only records an image size. In a full build it fills three version-keyed
 * dictionaries shared with the base class: the sorted parameter definitions, their flat form, and
 * the parameter IDs listed for firmware-based calculation.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using GarroVik.Communication.Base.DataTypes;
using System.Collections.Generic;
using System.Linq;

namespace GarroVik.Communication.LIN.ParameterImage
{
	[EditorBrowsable(EditorBrowsableState.Always)]
	public partial class FactoryParameterDMDInline : FactoryParameterDMS
	{
		public const string C_FACTORY_STANDARD_VERSION = "4.0.0";
		private const Int32 C_FACTORY_IMAGE_SIZE = 256;

		/// <summary>
		/// Maps each full-range current from 20 mA to 310 mA to an integer equal to the milliamp
		/// figure in its name divided by ten, so 2 to 31. Every entry is paired with true; for
		/// example, Current_150mA maps to (15, true).
		/// </summary>
		private Dictionary<EChargeDischargeCurrentFullRange, Tuple<Int32, Boolean>> ChargeDischargeCurrentFullRangeLookup { get; set; }
			= new Dictionary<EChargeDischargeCurrentFullRange, Tuple<int, bool>>()
			{
				{ EChargeDischargeCurrentFullRange.Current_20mA, new Tuple<Int32, Boolean>(2, true) },
				{ EChargeDischargeCurrentFullRange.Current_30mA, new Tuple<Int32, Boolean>(3, true) },
				{ EChargeDischargeCurrentFullRange.Current_40mA, new Tuple<Int32, Boolean>(4, true) },
				{ EChargeDischargeCurrentFullRange.Current_50mA, new Tuple<Int32, Boolean>(5, true) },
				{ EChargeDischargeCurrentFullRange.Current_60mA, new Tuple<Int32, Boolean>(6, true) },
				{ EChargeDischargeCurrentFullRange.Current_70mA, new Tuple<Int32, Boolean>(7, true) },
				{ EChargeDischargeCurrentFullRange.Current_80mA, new Tuple<Int32, Boolean>(8, true) },
				{ EChargeDischargeCurrentFullRange.Current_90mA, new Tuple<Int32, Boolean>(9, true) },
				{ EChargeDischargeCurrentFullRange.Current_100mA, new Tuple<Int32, Boolean>(10, true) },
				{ EChargeDischargeCurrentFullRange.Current_110mA, new Tuple<Int32, Boolean>(11, true) },
				{ EChargeDischargeCurrentFullRange.Current_120mA, new Tuple<Int32, Boolean>(12, true) },
				{ EChargeDischargeCurrentFullRange.Current_130mA, new Tuple<Int32, Boolean>(13, true) },
				{ EChargeDischargeCurrentFullRange.Current_140mA, new Tuple<Int32, Boolean>(14, true) },
				{ EChargeDischargeCurrentFullRange.Current_150mA, new Tuple<Int32, Boolean>(15, true) },
				{ EChargeDischargeCurrentFullRange.Current_160mA, new Tuple<Int32, Boolean>(16, true) },
				{ EChargeDischargeCurrentFullRange.Current_170mA, new Tuple<Int32, Boolean>(17, true) },
				{ EChargeDischargeCurrentFullRange.Current_180mA, new Tuple<Int32, Boolean>(18, true) },
				{ EChargeDischargeCurrentFullRange.Current_190mA, new Tuple<Int32, Boolean>(19, true) },
				{ EChargeDischargeCurrentFullRange.Current_200mA, new Tuple<Int32, Boolean>(20, true) },
				{ EChargeDischargeCurrentFullRange.Current_210mA, new Tuple<Int32, Boolean>(21, true) },
				{ EChargeDischargeCurrentFullRange.Current_220mA, new Tuple<Int32, Boolean>(22, true) },
				{ EChargeDischargeCurrentFullRange.Current_230mA, new Tuple<Int32, Boolean>(23, true) },
				{ EChargeDischargeCurrentFullRange.Current_240mA, new Tuple<Int32, Boolean>(24, true) },
				{ EChargeDischargeCurrentFullRange.Current_250mA, new Tuple<Int32, Boolean>(25, true) },
				{ EChargeDischargeCurrentFullRange.Current_260mA, new Tuple<Int32, Boolean>(26, true) },
				{ EChargeDischargeCurrentFullRange.Current_270mA, new Tuple<Int32, Boolean>(27, true) },
				{ EChargeDischargeCurrentFullRange.Current_280mA, new Tuple<Int32, Boolean>(28, true) },
				{ EChargeDischargeCurrentFullRange.Current_290mA, new Tuple<Int32, Boolean>(29, true) },
				{ EChargeDischargeCurrentFullRange.Current_300mA, new Tuple<Int32, Boolean>(30, true) },
				{ EChargeDischargeCurrentFullRange.Current_310mA, new Tuple<Int32, Boolean>(31, true) },
			};

		/// <summary>
		/// Constructor
		/// </summary>
		public FactoryParameterDMDInline()
			: base()
		{
			//init parameter definitions
			this.BuildParameterStructure(lazyLoad: true);

			//init class
			Init();
		}

		/// <summary>
		/// Returns a new instance, which runs the constructor's lazy build and Init, rather than a
		/// copy of this object's state.
		/// </summary>
		protected override IFactoryParameter getFactoryParameterObject()
		{
			return new FactoryParameterDMDInline();
		}

		/// <summary>
		/// Method builds factory parameter structure for full software version range.
		/// </summary>
		protected override void BuildParameterStructure(Boolean lazyLoad)
		{
			// Fresh dictionaries discard whatever earlier builds stored. The per-version builders
			// still remove an existing key before adding, so a later on-demand rebuild of one
			// version replaces its entry instead of throwing.
			this.oParameterSetDefinitions = new Dictionary<Version, SortedList<Int32, SParameterDefinition>>();
			this.dictFactoryImageSizes = new Dictionary<System.Version, int>();
			this.ParameterBaseFWCalculation = new Dictionary<Version, List<int>>();

			// Each builder gets the caller's lazyLoad flag. From the constructor that flag is
			// true, so the 2.0.0 builder only registers its image size.
			this.BuildParameterStructure200(lazyLoad);
			this.BuildParameterStructure312(lazyLoad);
			this.BuildParameterStructure41000(lazyLoad);
			this.BuildParameterStructure400(lazyLoad);
		}

		protected override void BuildParameterStructure(Version key)
		{
			if (key.CompareTo(new Version(2, 0, 0)) == 0)
			{
				// Passing false forces the full, non-lazy build for this version.
				this.BuildParameterStructure200(false);
			}
			else if (key.CompareTo(new Version(3, 12, 0)) == 0)
			{
				this.BuildParameterStructure312(false);
			}
			else if (key.CompareTo(new Version(4, 100, 0)) == 0)
			{
				this.BuildParameterStructure41000(false);
			}
			else if (key.CompareTo(new Version(4, 0, 0)) == 0)
			{
				this.BuildParameterStructure400(false);
			}
		}

		/// <summary>
		/// Reads the hardware information from the base class's static lookup for
		/// EDevice.DMDinline.
		/// </summary>
		public override HardwareInfo GetHardwareInfo()
		{
			return FactoryParameterDMS.GetHardwareInfo(EDevice.DMDinline);
		}

		/// <summary>
		/// Method builds factory parameter structure for software version 2.0.0.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		private void BuildParameterStructure200(Boolean lazyLoad)
		{
			// The Synchronized attribute locks on the instance, so concurrent calls of this
			// builder on one object run one at a time over the shared dictionaries.
			List<Int32> lstBaseParameterFWCalc = null;
			// The local size 7100 is what gets passed to GetParameter_DMDinline200, while the
			// dictionary below records C_FACTORY_IMAGE_SIZE (256) for this version.
			Int32 I_FACTORY_IMAGE_SIZE = 7100;
			Version oVersion = new Version(2, 0, 0);

			// Registration happens before the lazy check and only when the key is absent, so the
			// lazy pass followed by a full build still leaves exactly one entry.
			if (!dictFactoryImageSizes.ContainsKey(oVersion))
				dictFactoryImageSizes.Add(oVersion, C_FACTORY_IMAGE_SIZE);

			if (lazyLoad)
				return;

			SortedList<Int32, SParameterDefinition> dictDefinition = this.GetParameter_DMDinline200(I_FACTORY_IMAGE_SIZE, out lstBaseParameterFWCalc);

			foreach (KeyValuePair<Int32, SParameterDefinition> item in dictDefinition)
			{
				// Parameters 7192 and 7194 receive every EChargeDischargeCurrentFullRange value as
				// combobox choices.
				if (item.Value.ParameterID == 7192 || item.Value.ParameterID == 7194)
				{
					item.Value.ComboboxElements.AddRange(Enum.GetValues(typeof(EChargeDischargeCurrentFullRange)).Cast<Enum>().ToList());
				}
			}

			// Each AddRange appends only IDs not already in the list. Starting from a list with
			// none of them, these calls add 7192, 7194, 7161, 7158, 7266 and 7268 in that order,
			// skipping the repeated 7158 and 7161.
			lstBaseParameterFWCalc.AddRange(new Int32[] { 7192 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
			lstBaseParameterFWCalc.AddRange(new Int32[] { 7194 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));

			lstBaseParameterFWCalc.AddRange(new Int32[] { 7161 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
			lstBaseParameterFWCalc.AddRange(new Int32[] { 7158, 7161, 7266 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
			lstBaseParameterFWCalc.AddRange(new Int32[] { 7158, 7161, 7268 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));

			// Distinct also removes any repeats already present in the list returned by
			// GetParameter_DMDinline200.
			lstBaseParameterFWCalc = lstBaseParameterFWCalc.Distinct().ToList();

			//PARA Limits(Min / Max)
			dictDefinition = this.SetMinMaxDataTypeLimits(dictDefinition, true);

			// Removing before adding, on each of the three dictionaries, lets a rebuild of 2.0.0
			// replace its entries, since Dictionary.Add throws on an existing key.
			if (this.oParameterSetDefinitionsDict.ContainsKey(oVersion))
			{
				this.oParameterSetDefinitionsDict.Remove(oVersion);
			}
			// The flat form is built from the definitions after their min/max limits have been
			// set.
			this.oParameterSetDefinitionsDict.Add(oVersion, this.GetFlatParameterStructure(dictDefinition, oVersion));

			if (this.oParameterSetDefinitions.ContainsKey(oVersion))
			{
				this.oParameterSetDefinitions.Remove(oVersion);
			}
			this.oParameterSetDefinitions.Add(oVersion, dictDefinition);

			if (this.ParameterBaseFWCalculation.ContainsKey(oVersion))
			{
				this.ParameterBaseFWCalculation.Remove(oVersion);
			}
			// The stored list is the deduplicated one, including the six IDs added above.
			this.ParameterBaseFWCalculation.Add(oVersion, lstBaseParameterFWCalc);
		}
	}
}
