using System.Drawing.Drawing2D;

namespace Jalterel.Drawing.Effects.Blur1
{
	/// <summary>
	/// 图像区域的填充方式
	/// </summary>
	internal enum FillType {
		/// <summary>
		/// 普通的，不会造成Alpha值的变动
		/// </summary>
		Normal,
		/// <summary>
		/// 直线填充类型的区域存在着Alpha值差
		/// </summary>
		Linear,
		/// <summary>
		/// 椭圆填充类型的区域存在着Alpha值差
		/// </summary>
		Radial,
	}
	/// <summary>
	/// 图象截取模式，包括
	/// 替换模式（原区域被覆盖）,
	/// 添加模式（原区域照常，新区域被添加）,
	/// 相减模式（新区域被从原区域中剪掉）
	/// </summary>
	internal enum SelectionMode {
		/// <summary>
		/// Replace overwrites the old selection, Add unites with it, Subtract removes the new area
		/// from it.
		/// </summary>
		Replace, Add, Subtract
	}
}
