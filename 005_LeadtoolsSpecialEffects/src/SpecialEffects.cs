/*
 * Declares the public types callers pass into the special-effects API: a progress callback
 * delegate and enums that pick shapes, bevel styles, text styles, fill patterns, gradients,
 * transitions and text alignment. The shape, pattern, gradient and transition enums group their
 * members into numeric bands, each with a Class marker at its lowest value and a Max marker at its
 * highest, so a value's family can be found by a range test. Several names share one value, so
 * they compare equal. The alignment enum is a bit-flag set meant to be combined with OR.
 */
using System;
using System.Runtime.InteropServices;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;

namespace Leadtools.SpecialEffects
{
   /// <summary>
   /// The bool result is marshaled as a single byte rather than the default four-byte Win32 BOOL,
   /// so unmanaged code calling this delegate must read and write one byte.
   /// </summary>
   [return: MarshalAs(UnmanagedType.U1)]
   public delegate bool SpecialEffectsProgress(int percent);

   /// <summary>
   /// Shape families sit in bands of one thousand, from squares at 1000 up to arrows at 11000. A
   /// family test is Class &lt;= value &lt;= Max; for example Star16 is 9003, which falls within
   /// StarClass 9000 and StarMax 9005.
   /// </summary>
   public enum SpecialEffectsShape
   {
      /* Arrow shapes */
      ArrowClass = 11000,
      ArrowL = 11000,
      ArrowR = 11001,
      ArrowT = 11002,
      ArrowB = 11003,
      Arrow2LAndR = 11004,
      Arrow2TAndB = 11005,
      Arrow2LAndT = 11006,
      Arrow2LAndB = 11007,
      Arrow2RAndT = 11008,
      Arrow2RAndB = 11009,
      Arrow3LAndTAndR = 11010,
      Arrow3TAndRAndB = 11011,
      Arrow3LAndBAndR = 11012,
      Arrow3LAndTAndB = 11013,
      Arrow4LAndTAndRAndB = 11014,
      ArrowMax = 11014,

      /* Cross shapes */
      CrossClass = 10000,
      CrossSMALL = 10000,
      CrossMEDIUM = 10001,
      CrossLARGE = 10002,
      CrossMax = 10002,

      /* Star shapes */
      StarClass = 9000,
      Star4 = 9000,
      Star5 = 9001,
      Star8 = 9002,
      Star16 = 9003,
      Star24 = 9004,
      Star32 = 9005,
      StarMax = 9005,

      /* Ellipse shapes */
      EllipseClass = 8000,
      /// <summary>
      /// No member in this group is declared at 8000 itself; Ellipse, listed under the other
      /// shapes, holds that value, so this band runs from 8000 to 8012.
      /// </summary>
      Ellipse90LT = 8001,
      Ellipse90LB = 8002, 
      Ellipse90RT = 8003,
      Ellipse90RB = 8004,
      Ellipse180L = 8005,
      Ellipse180R = 8006,
      Ellipse180T = 8007,
      Ellipse180B = 8008,
      Ellipse270LT = 8009,
      Ellipse270LB = 8010,
      Ellipse270RT = 8011,
      Ellipse270RB = 8012,
      EllipseMax = 8012,

      /* Circle shapes */
      CircleClass = 7000,
      Circle = 7000,
      Circle90LT = 7001,
      Circle90LB = 7002,
      Circle90RT = 7003,
      Circle90RB = 7004,
      Circle180L = 7005,
      Circle180R = 7006,
      Circle180T = 7007,
      Circle180B = 7008,
      Circle270LT = 7009,
      Circle270LB = 7010,
      Circle270RT = 7011,
      Circle270RB = 7012,
      CircleMax = 7012,

      /* Other shapes */
      OtherClass = 6000,
      Octagon = 6000,
      Diamond = 6001,
      Pentagon = 6002,
      Hexagon = 6003,
      Line = 6004,
      Region = 6005,
      /// <summary>
      /// Ellipse has the value 8000, equal to EllipseClass, so a range test places it in the
      /// ellipse band (8000 to 8012), not in the 6000 to 6005 band of its neighbours.
      /// </summary>
      Ellipse = 8000, 
      OtherMax = 6005,

      /* Triangle shapes */
      TriangleClass = 5000,
      TriangleEquilateralL = 5000,
      TriangleEquilateralR = 5001,
      TriangleEquilateralT = 5002,
      TriangleEquilateralB = 5003,
      TriangleIsoscelesL = 5004,
      TriangleIsoscelesR = 5005,
      TriangleIsoscelesT = 5006,
      TriangleIsoscelesB = 5007,
      TriangleRightLT = 5008,
      TriangleRightLB = 5009,
      TriangleRightRT = 5010,
      TriangleRightRB = 5011,
      TriangleMax = 5011,

      /* Trapezoid shapes */
      TrapezoidClass = 4000,
      TrapezoidL = 4000,
      TrapezoidR = 4001,
      TrapezoidT = 4002,
      TrapezoidB = 4003,
      TrapezoidMax = 4003,

      /* Parallelogram shapes */
      ParallelogramClass = 3000,
      ParallelogramL = 3000,
      ParallelogramR = 3001,
      ParallelogramT = 3002,
      ParallelogramB = 3003,
      ParallelogramMax = 3003,

      /* Rectangular shapes */
      RectangleClass = 2000,
      Rectangle = 2000,
      RectangleRounded = 2001,
      RectangleMax = 2001,

      /* Square shapes */
      SquareClass = 1000,
      Square = 1000,
      SquareRounded = 1001,
      SquareMax = 1001
   }

   /// <summary>
   /// Outer and inner styles use the same three values, 0 to 2, so a value of one converts to the
   /// same-named member of the other by a cast.
   /// </summary>
   public enum SpecialEffectsOuterStyle
   {
      None   = 0,
      Inset  = 1,
      Raised = 2
   }

   public enum SpecialEffectsInnerStyle
   {
      None   = 0,
      Inset  = 1,
      Raised = 2
   }

   /// <summary>
   /// The numbers do not follow the order of weight: light and heavy insets are 1 and 2, but extra
   /// light and extra heavy are 8 and 9, and the raised group likewise jumps from 3 and 4 to 10 and
   /// 11. A numeric comparison therefore does not rank intensity.
   /// </summary>
   public enum SpecialEffectsTextStyle
   {
      Normal           = 0,
      InsetLight       = 1,
      InsetHeavy       = 2,
      InsetExtraLight  = 8,
      InsetExtraHeavy  = 9,
      RaisedLight      = 3,
      RaisedHeavy      = 4,
      RaisedExtraLight = 10,
      RaisedExtraHeavy = 11,
      DropShadow       = 5,
      BlockShadow      = 6,
      OutlineBlock     = 7
   }

   /// <summary>
   /// PatternClass and Solid are both 0 and Max is 7, so every valid pattern lies in 0 to 7.
   /// </summary>
   public enum SpecialEffectsPatternStyle
   {
      PatternClass     = 0,

      Solid            = 0,
      Transparent      = 1,
      HorizontalLine   = 2,
      VerticalLine     = 3,
      DownwardDiagonal = 4,
      UpwardDiagonal   = 5,
      Cross            = 6,
      DiagonalCross    = 7,

      Max          = 7
   }

   public enum SpecialEffectsGradientStyle
   {
      LineClass  = 1000,

      LineLToR   = 1000,
      LineRToL   = 1001,
      LineTToB   = 1002,
      LineBToT   = 1003,
      LineLTToRB = 1004,
      LineLBToRT = 1005,
      LineRTToLB = 1006,
      LineRBToLT = 1007,
      Line2LAndRToC = 1008,
      Line2CToLAndR = 1009,
      Line2TAndBToC = 1010,
      Line2CToTAndB = 1011,
      Line2LTAndRBToC = 1012,
      Line2CToLTAndRB = 1013,
      Line2RTAndLBToC = 1014,
      Line2CToRTAndLB = 1015,
      LineMax = 1015,

      AngleClass = 2000,

      AngleToLT  = 2000,
      AngleToLB  = 2001,
      AngleToRT  = 2002,
      AngleToRB  = 2003,
      AngleFromLT = 2004,
      AngleFromLB = 2005,
      AngleFromRT = 2006,
      AngleFromRB = 2007,
      AngleMax   = 2007,

      RectangleClass = 3000,

      RectangleToC   = 3000,
      RectangleFromC = 3001,
      RectangleMax   = 3001,

      EllipseClass = 4000,

      EllipseToC   = 4000,
      EllipseFromC = 4001,
      EllipseMax   = 4001,

      ConeClass = 5000,

      ConeFromL   = 5000,
      ConeFromR   = 5001,
      ConeFromT   = 5002,
      ConeFromB   = 5003,
      ConeFromLT  = 5004,
      ConeFromLB  = 5005,
      ConeFromRT  = 5006,
      ConeFromRB  = 5007,
      ConeMax     = 5007
   }

   /// <summary>
   /// The pattern band here has no Transparent entry, so from HorzLine onwards its values are one
   /// lower than the matching PatternStyle members; HorzLine is 1 where HorizontalLine is 2, so a
   /// cast between the two enums picks a different pattern. The line, angle, rectangle, ellipse and
   /// cone bands repeat the numbers of SpecialEffectsGradientStyle.
   /// </summary>
   public enum SpecialEffectsTransitionStyle
   {
      PatternClass = 0,

      Solid        = 0,
      HorzLine     = 1,
      VertLine     = 2,
      DownwardDiagnoal = 3,
      UpwardDiagnoal = 4,
      Cross        = 5,
      DiagCross    = 6,

      PatternMax   = 6,



      LineClass  = 1000,

      LineLToR   = 1000,
      LineRToL   = 1001,
      LineTToB   = 1002,
      LineBToT   = 1003,
      LineLTToRB = 1004,
      LineLBToRT = 1005,
      LineRTToLB = 1006,
      LineRBToLT = 1007,
      Line2LAndRToC = 1008,
      Line2CToLAndR = 1009,
      Line2TAndBToC = 1010,
      Line2CToTAndB = 1011,
      Line2LTAndRBToC = 1012,
      Line2CToLTAndRB = 1013,
      Line2RTAndLBToC = 1014,
      Line2CToRTAndLB = 1015,
      LineMax = 1015,

      AngleClass = 2000,

      AngleToLT  = 2000,
      AngleToLB  = 2001,
      AngleToRT  = 2002,
      AngleToRB  = 2003,
      AngleFromLT = 2004,
      AngleFromLB = 2005,
      AngleFromRT = 2006,
      AngleFromRB = 2007,
      AngleMax   = 2007,

      RectangleClass = 3000,

      RectangleToC   = 3000,
      RectangleFromC = 3001,
      RectangleMax   = 3001,

      EllipseClass = 4000,

      EllipseToC   = 4000,
      EllipseFromC = 4001,
      EllipseMax   = 4001,

      ConeClass = 5000,

      ConeFromL   = 5000,
      ConeFromR   = 5001,
      ConeFromT   = 5002,
      ConeFromB   = 5003,
      ConeFromLT  = 5004,
      ConeFromLB  = 5005,
      ConeFromRT  = 5006,
      ConeFromRB  = 5007,
      ConeMax     = 5007
   }

   /// <summary>
   /// Horizontal choices use bits 0x00F0, vertical choices use 0x0F00 and WordWrap uses 0x1000, so
   /// one of each combines cleanly: HorizontalCenter | Bottom | WordWrap gives 0x1210. Left, Top
   /// and None are all 0, so HasFlag(Left) is true for any value.
   /// </summary>
   [FlagsAttribute]
   public enum SpecialEffectsTextAlignmentFlags
   {
      None              = 0,

      Left              = 0x0000,
      HorizontalCenter  = 0x0010,
      Right             = 0x0020,

      Top               = 0x0000,
      VerticalCenter    = 0x0100,
      Bottom            = 0x0200,

      WordWrap          = 0x1000
   }
}
