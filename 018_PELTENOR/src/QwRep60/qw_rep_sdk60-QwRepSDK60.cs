/*
 * Declares two integer enumerations that match constants of a COM type library, so managed code
 * can pass field kinds and statistic selectors by name rather than by raw number. Both carry
 * TypeIdentifier and Guid attributes. These let the runtime treat each enum as equivalent to the
 * type with the same scope and name in other assemblies.
 */
namespace QwRep60 {
	/// <summary>
	/// The TypeIdentifier scope and name together form the identity used for type equivalence, so
	/// editing either separates this enum from its counterparts.
	/// </summary>
	[global::System.Runtime.InteropServices.TypeIdentifierAttribute("6932f226-6794-4c67-93c8-ea471f041a41", "QwRep60.qwFieldTypes")]
	[global::System.Runtime.InteropServices.GuidAttribute("93A4EC93-E595-48E8-A6E6-CAA6D1A7C9B7")]
	public enum qwFieldTypes {
		/// <summary>
		/// Being zero, this is what default(qwFieldTypes) and any unassigned field of this type
		/// read as.
		/// </summary>
		qwDateTime = 0,
		qwText = 1,
		qwPopup = 2,
		qwLookup = 3,
		qwNumeric = 4,
		qwAverage = 5,
		qwRange = 6,
		qwCalculated = 7,
	}
	
	/// <summary>
	/// Values here are sparse: 4, 5, 30, 31, 52 to 54 and 91 to 93 are absent. Looping over a
	/// numeric range or casting arbitrary integers can therefore yield values with no member;
	/// Enum.GetValues and Enum.IsDefined report only the listed ones.
	/// </summary>
	[global::System.Runtime.InteropServices.TypeIdentifierAttribute("6932f226-6794-4c67-93c8-ea471f041a41", "QwRep60.qwDataStatTypeConstants")]
	[global::System.Runtime.InteropServices.GuidAttribute("4922314A-1A4E-469B-B4F2-E4F17C54855A")]
	public enum qwDataStatTypeConstants {
		/// <summary>
		/// Numbering starts at 1, so default(qwDataStatTypeConstants) is 0, which names no member.
		/// </summary>
		DST_NUMPOINTS = 1,
		DST_TARGETDEV = 2,
		DST_POPSD = 3,
		DST_RANGESD = 6,
		DST_MAXVALUE = 7,
		DST_CALCUSL = 8,
		DST_CALCUCL = 9,
		DST_CALCUWL = 10,
		DST_AVERAGE = 11,
		DST_CALCLWL = 12,
		DST_CALCLCL = 13,
		DST_CALCLSL = 14,
		DST_MINVALUE = 15,
		DST_MEDIAN = 16,
		DST_OBSPPM = 17,
		DST_OBSPCT = 18,
		DST_CALCPPM = 19,
		DST_CALCPCT = 20,
		DST_CR = 21,
		DST_TZ = 22,
		DST_CPK = 23,
		DST_CV = 24,
		DST_RULE = 25,
		DST_RANGEUCL = 26,
		DST_RANGEAVG = 27,
		DST_RANGEUWL = 28,
		DST_RANGELWL = 29,
		DST_SUM = 32,
		DST_LASTVALUE = 33,
		DST_SDMETHOD = 34,
		DST_AVGMETHOD = 35,
		DST_CP = 36,
		DST_SIGMA = 37,
		DST_VNO = 38,
		DST_VNAME = 39,
		DST_VXREF = 40,
		DST_VTYPE = 41,
		DST_VLENGTH = 42,
		DST_VDECIMALS = 43,
		DST_VSAMPLING = 44,
		DST_VREPTYPE = 45,
		DST_VMAX = 46,
		DST_VUSL = 47,
		DST_VUCL = 48,
		DST_VUWL = 49,
		DST_VTGT = 50,
		DST_VLWL = 51,
		DST_VLCL = 55,
		DST_VLSL = 56,
		DST_VMIN = 57,
		DST_VUNITS = 58,
		DST_VCATEGORY = 59,
		DST_VLIMITSBASEDON = 60,
		DST_VLIMITSCENTEREDON = 61,
		DST_OBSPPM_LWL = 62,
		DST_OBSPCT_LWL = 63,
		DST_CALCPPM_LWL = 64,
		DST_CALCPCT_LWL = 65,
		DST_OBSPPM_LCL = 66,
		DST_OBSPCT_LCL = 67,
		DST_CALCPPM_LCL = 68,
		DST_CALCPCT_LCL = 69,
		DST_OBS_N_OSL = 70,
		DST_CALC_N_OSL = 71,
		DST_OBSPCT_BELOW_LSL = 72,
		DST_OBSPPM_BELOW_LSL = 73,
		DST_OBS_N_BELOW_LSL = 74,
		DST_CALCPCT_BELOW_LSL = 75,
		DST_CALCPPM_BELOW_LSL = 76,
		DST_CALC_N_BELOW_LSL = 77,
		DST_OBS_N_BELOW_LCL = 78,
		DST_CALC_N_BELOW_LCL = 79,
		DST_OBS_N_BELOW_LWL = 80,
		DST_CALC_N_BELOW_LWL = 81,
		DST_OBSPCT_BELOW_TGT = 82,
		DST_OBSPPM_BELOW_TGT = 83,
		DST_OBS_N_BELOW_TGT = 84,
		DST_CALCPCT_BELOW_TGT = 85,
		DST_CALCPPM_BELOW_TGT = 86,
		DST_CALC_N_BELOW_TGT = 87,
		DST_OBSPCT_ON_TGT = 88,
		DST_OBSPPM_ON_TGT = 89,
		DST_OBS_N_ON_TGT = 90,
		DST_OBSPCT_ABOVE_TGT = 94,
		DST_OBSPPM_ABOVE_TGT = 95,
		DST_OBS_N_ABOVE_TGT = 96,
		DST_CALCPCT_ABOVE_TGT = 97,
		DST_CALCPPM_ABOVE_TGT = 98,
		DST_CALC_N_ABOVE_TGT = 99,
		DST_OBSPCT_ABOVE_UWL = 100,
		DST_OBSPPM_ABOVE_UWL = 101,
		DST_OBS_N_ABOVE_UWL = 102,
		DST_CALCPCT_ABOVE_UWL = 103,
		DST_CALCPPM_ABOVE_UWL = 104,
		DST_CALC_N_ABOVE_UWL = 105,
		DST_OBSPCT_ABOVE_UCL = 106,
		DST_OBSPPM_ABOVE_UCL = 107,
		DST_OBS_N_ABOVE_UCL = 108,
		DST_CALCPCT_ABOVE_UCL = 109,
		DST_CALCPPM_ABOVE_UCL = 110,
		DST_CALC_N_ABOVE_UCL = 111,
		DST_OBSPCT_ABOVE_USL = 112,
		DST_OBSPPM_ABOVE_USL = 113,
		DST_OBS_N_ABOVE_USL = 114,
		DST_CALCPCT_ABOVE_USL = 115,
		DST_CALCPPM_ABOVE_USL = 116,
		DST_CALC_N_ABOVE_USL = 117,
		DST_UCIoPPM = 118,
		DST_UCIcPPM = 119,
		DST_CURRENT_USL = 120,
		DST_CURRENT_UCL = 121,
		DST_CURRENT_UWL = 122,
		DST_CURRENT_TGT = 123,
		DST_CURRENT_LWL = 124,
		DST_CURRENT_LCL = 125,
		DST_CURRENT_LSL = 126,
		DST_PPK = 127,
		DST_PP = 128,
		DST_PPU = 129,
		DST_PPL = 130,
		DST_CPU = 131,
		/// <summary>
		/// Each member is passed to COM as its integer value, so renumbering any member changes
		/// which constant the library receives.
		/// </summary>
		DST_CPL = 132,
	}
}
