/*
 * Parses one semicolon-separated flight log row into a flat set of settable properties for a
 * waypoint on the calculated route: position, airway, FIR, course, distance, time, fuel, weather
 * and speed values. The static TryParse splits the row, creates the instance through the
 * constructor once index and state are read, then fills the other properties by fixed field
 * position. Floating-point fields are read with the invariant culture, directly or through
 * TryParsePPSDouble, so a '.' decimal separator is expected whatever the machine culture.
 */
using SelnoTix.Utility.ASErrorHandling;
using System;
using System.Globalization;
using System.Linq;
using System.Security.Cryptography;

namespace SelnoTix.Domain.ASFlight
{
    public class FFlightLogElementData
    {
        #region -- Member variables --
        /// <summary>
        /// One logger for the type, created when the type is initialized and shared by every
        /// instance.
        /// </summary>
        private static ASLog m_log = ASLogManager.Instance.GetLogger(typeof(FFlightLogElementData));
        #endregion


        #region -- Constructors and Destructor --

        /// <summary>
        /// Initializes a new instance of the <see cref="FFlightLogElementData"/> class.
        /// </summary>
        /// <param name="nIndex">Index.</param>
        /// <param name="nStateId">State Id.</param>
        public FFlightLogElementData(int nIndex, int nStateId)
        {
            // Only these two are set here; every other property keeps its type default (0, false,
            // null or TimeSpan.Zero) until TryParse fills it.
            Index = nIndex;
            StateId = nStateId;
        }

        #endregion


        #region -- TryParse --

        /// <summary>
        /// Returns false only for a short row or a bad index, state or accumulated time; most other fields fall
        /// back to 0 or keep their previous value on bad input.
        /// </summary>
        public static Boolean TryParse(string elements, out FFlightLogElementData element)
        {
            //007470;5800246;75.96337;429.531;75.96337390;2972;3691;5615;-395;1332;TULSA VOR;GBR;;;;;;;;;;;;;;;235;286;-23129;-23020;71;-393;  ;363;404;354;   0;  0;  0;
            string[] parts = elements.Split(new char[] { ';' });
            // 41 is the smallest count for which parts[40], the last field read, is a valid index;
            // fields beyond it are ignored.
            if (parts.Length < 41)
            {
                element = null;
                return false;
            }

            // 按索引 0 和 1 解析整数值
            int index = 0;
            int state = 0;
            // Leading zeros are accepted, so "007470" gives Index 7470; because of the
            // short-circuit, the state is not read when the index fails.
            if (!int.TryParse(parts[0].Trim(), out index) || !int.TryParse(parts[1].Trim(), out state))
            {
                element = null;
                return false;
            }
            // From here on element is non-null, so a later false return still hands the caller an
            // instance; callers must test the return value rather than element.
            element = new FFlightLogElementData(index, state);

            // 按索引 2 解析积累时间（分钟）
            TimeSpan accumulatedTime;
            double minutesValue;
            // Field 2 holds minutes: 75.96337 becomes a TimeSpan of about 1 h 15 min 57.8 s.
            if (double.TryParse(parts[2].Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out minutesValue))
            {
                accumulatedTime = TimeSpan.FromMinutes(minutesValue);
            }
            else
            {
                // On this path only Index and StateId have been set on element.
                return false;
            }

            // 按索引 3 解析积累的燃料
            double accumulatedFuel = 0;
            // The result is ignored; on failure TryParse writes 0, so accumulated fuel becomes 0
            // and the row still succeeds.
            double.TryParse(parts[3].Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out accumulatedFuel);

            // 用默认解析处理剩余字段
            string waypointId = parts[4].Trim();

            // 索引 10 为 WaypointName，索引 11 为 FIR
            element.WaypointName = parts[10].Trim();
            // Indexing assumes at least 41 fields; a shorter line is rejected above with a false
            // return.
            string fir = parts[11].Trim();

            // 对数值字段使用默认解析，并在解析失败时回退为 0
            double waypointLatitude = 0;
            double waypointLongitude = 0;
            double waypointVariation = 0;
            double waypointFrequency = 0;
            int waypointType = 0;
            int flightLevel = 0;

            // Each of these falls to 0 on blank or malformed text, so a 0 latitude or longitude
            // cannot be told apart from a missing one.
            double.TryParse(parts[5].Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out waypointLatitude);
            double.TryParse(parts[6].Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out waypointLongitude);
            double.TryParse(parts[7].Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out waypointVariation);
            double.TryParse(parts[8].Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out waypointFrequency);
            int.TryParse(parts[9].Trim(), out waypointType);
            // Field 14 is read before fields 12 and 13, which are copied as text further down.
            int.TryParse(parts[14].Trim(), out flightLevel);

            // 索引 23 表示 Procedure，有默认值
            int procedure = 0;
            // Field 23 is read ahead of the airway fields and stored at the end, narrowed to
            // short.
            int.TryParse(parts[23].Trim(), out procedure);

            // Airway 相关信息（parts[15..20]）解析，空值则保持为默认值 null 或 0
            string airwayId = parts[15].Trim();
            // Assigned even when blank, so AirwayId is an empty string rather than null for rows
            // with no airway.
            element.AirwayId = airwayId;

            // Fields 16 to 20 are read only for airway rows; otherwise the airway numbers stay 0
            // and AirwayCompulsaryPoint stays false.
            if (!String.IsNullOrEmpty(airwayId))
            {
                int airwayCruiseTable = 0;
                int airwayMinFL = 0;
                int airwayMaxFL = 0;
                double airwayCourse = 0;
                int airwayCompulsaryPoint = 0;

                // parts[16] 的 CruiseTable
                if (int.TryParse(parts[16].Trim(), out airwayCruiseTable))
                {
                    element.AirwayCruiseTable = airwayCruiseTable;
                }

                // parts[17] 最小飞行高度
                if (int.TryParse(parts[17].Trim(), out airwayMinFL))
                {
                    element.AirwayMinFL = airwayMinFL;
                }

                // parts[18] 最大飞行高度
                if (int.TryParse(parts[18].Trim(), out airwayMaxFL))
                {
                    element.AirwayMaxFL = airwayMaxFL;
                }

                // parts[19] 航道
                if (double.TryParse(parts[19].Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out airwayCourse))
                {
                    element.AirwayCourse= airwayCourse;
                }

                // parts[20] 是否为强制点（bool）
                if (int.TryParse(parts[20].Trim(), out airwayCompulsaryPoint))
                {
                    // Only the value 1 marks a compulsory point; 0, 2 or any other number gives
                    // false.
                    element.AirwayCompulsaryPoint = airwayCompulsaryPoint == 1;
                }
            }

            // 按索引 21 和 22 解析 CalculatedCourse 和 AccumulatedDistance
            double calculatedCourse = 0;
            // A failed parse leaves the property at its default 0, the same result as assigning
            // the zeroed variable.
            if (double.TryParse(parts[21].Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out calculatedCourse))
            {
                element.CalculatedCourse = calculatedCourse;
            }

            double accumulatedDistance = 0;
            if (double.TryParse(parts[22].Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out accumulatedDistance))
            {
                element.AccumulatedDistance = accumulatedDistance;
            }

            // 赋值给元素实例
            element.AccumulatedTime = accumulatedTime;
            element.AccumulatedFuel = accumulatedFuel;
            element.WaypointId = waypointId;
            element.WaypointLatitude = waypointLatitude;
            element.WaypointLongitude = waypointLongitude;
            element.WaypointVariation = waypointVariation;
            element.WaypointFrequency = waypointFrequency;
            element.WaypointType = waypointType;
            element.FlightLevel = flightLevel;
            element.FIR = fir;
            // Fields 12 and 13 are copied as trimmed text without checks, so blank fields give
            // empty strings.
            element.CalculatedFromFIR = parts[12].Trim();
            element.CalculatedToFIR = parts[13].Trim();
            // The cast narrows the int to short, so a value outside the short range does not keep
            // its value.
            element.Procedure = (short)procedure;

            int msa = 0;
            int isa = 0;
            int temperature = 0;
            int windDirection = 0;
            int windVelocity = 0;
            int windCorrection = 0;
            int turbulence = 0;
            int trueAirSpeed = 0;
            int groundSpeed = 0;
            int magneticHeading = 0;
            int trueHeading = 0;
            int magneticTrack = 0;
            int trueTrack = 0;
            int accumulatedCALVELIADistance = 0;
            double fuelFlow = 0;
            double minimumRequiredFuel = 0;
            double minimumRequiredContingencyFuel = 0;

            // These fields are not trimmed, but int.TryParse with default styles accepts leading
            // and trailing spaces, so "   0" parses as 0, while an all-blank field such as "  "
            // fails and leaves 0. The calls are not in field order; the index inside each call,
            // not its position, decides which property gets the value.
            int.TryParse(parts[26], out msa);
            int.TryParse(parts[24], out isa);
            int.TryParse(parts[25], out temperature);
            int.TryParse(parts[27], out windDirection);
            int.TryParse(parts[28], out windVelocity);
            int.TryParse(parts[30], out windCorrection);
            int.TryParse(parts[29], out turbulence);
            int.TryParse(parts[31], out trueAirSpeed);
            int.TryParse(parts[32], out groundSpeed);
            int.TryParse(parts[34], out magneticHeading);
            int.TryParse(parts[35], out trueHeading);
            int.TryParse(parts[36], out magneticTrack);
            int.TryParse(parts[37], out trueTrack);
            int.TryParse(parts[33], out accumulatedCALVELIADistance);
            // Fields 38 to 40 may hold decimals, so they go through the invariant-culture helper.
            TryParsePPSDouble(parts[38], out fuelFlow);
            TryParsePPSDouble(parts[39], out minimumRequiredFuel);
            TryParsePPSDouble(parts[40], out minimumRequiredContingencyFuel);

            element.MSA = msa;
            element.ISA = isa;
            element.Temperature = temperature;
            element.WindDirection = windDirection;
            element.WindVelocity = windVelocity;
            element.WindCorrection = windCorrection;
            element.Turbulence = turbulence;
            element.TrueAirSpeed = trueAirSpeed;
            element.GroundSpeed = groundSpeed;
            element.MagneticHeading = magneticHeading;
            element.TrueHeading = trueHeading;
            element.MagneticTrak = magneticTrack;
            element.TrueTrack = trueTrack;
            element.AccumulatedCALVELIADistance = accumulatedCALVELIADistance;
            element.FuelFlow = fuelFlow;
            element.MinimumRequiredFuel = minimumRequiredFuel;
            element.MinimumRequiredContingencyFuel = minimumRequiredContingencyFuel;

            return true;
        }

        /// <summary>
        /// Float style allows a sign, a decimal point and an exponent but no thousands separator,
        /// so "1,234.5" fails and sets d to 0, while "1.5E3" gives 1500.
        /// </summary>
        public static Boolean TryParsePPSDouble(string s, out double d)
        {
            return double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out d);
        }

        #endregion

        #region -- 属性 --
        /// <summary>获取或设置索引。</summary>
        public int Index { get; set; }

        /// <summary>获取或设置状态标识符。</summary>
        public int StateId { get; set; }

        /// <summary>获取或设置累计时间。</summary>
        public TimeSpan AccumulatedTime { get; set; }

        /// <summary>获取或设置累计燃料。</summary>
        public double AccumulatedFuel { get; set; }

        /// <summary>获取或设置航路点标识符。</summary>
        public string WaypointId { get; set; }

        /// <summary>获取或设置航路点纬度。</summary>
        public double WaypointLatitude { get; set; }

        /// <summary>获取或设置航路点经度。</summary>
        public double WaypointLongitude { get; set; }

        /// <summary>获取或设置航路点磁偏角。</summary>
        public double WaypointVariation { get; set; }

        /// <summary>获取或设置航路点频率。</summary>
        public double WaypointFrequency { get; set; }

        /// <summary>获取或设置航路点类型。</summary>
        public int WaypointType { get; set; }

        /// <summary>获取或设置航路点名称。</summary>
        public string WaypointName { get; set; }

        /// <summary>获取或设置飞行信息区。</summary>
        public string FIR { get; set; }

        /// <summary>获取或设置计算得到的来自 FIR。</summary>
        public string CalculatedFromFIR { get; set; }

        /// <summary>获取或设置计算得到的到达 FIR。</summary>
        public string CalculatedToFIR { get; set; }

        /// <summary>获取或设置飞行高度层。</summary>
        public int FlightLevel { get; set; }

        /// <summary>获取或设置航路的标识。 Empty if not from an airway</summary>
        public string AirwayId { get; set; }

        /// <summary>获取或设置航路的巡航表格</summary>
        public int AirwayCruiseTable { get; set; }

        /// <summary>获取或设置航路上的最小飞行高度层</summary>
        public int AirwayMinFL { get; set; }

        /// <summary>获取或设置航路上的最大飞行高度层</summary>
        public int AirwayMaxFL { get; set; }

        /// <summary>获取或设置航路航向</summary>
        public double AirwayCourse { get; set; }

        /// <summary>获取或设置是否为强制点。</summary>
        public Boolean AirwayCompulsaryPoint { get; set; }

        /// <summary>获取或设置计算得到的航向。</summary>
        public double CalculatedCourse { get; set; }

        /// <summary>获取或设置累计已飞距离。</summary>
        public double AccumulatedDistance { get; set; }

        /// <summary>获取或设置飞行程序。</summary>
        public short Procedure { get; set; }

        /// <summary>获取或设置最小安全高度。</summary>
        public int MSA { get; set; }

        /// <summary>获取或设置国际标准大气（ISA）偏差值。</summary>
        public int ISA { get; set; }

        /// <summary>获取或设置温度。</summary>
        public int Temperature { get; set; }

        /// <summary>获取或设置风向。</summary>
        public int WindDirection { get; set; }

        /// <summary>获取或设置风速。</summary>
        public int WindVelocity { get; set; }

        /// <summary>获取或设置风修正值。</summary>
        public int WindCorrection { get; set; }

        /// <summary>获取或设置湍流等级。</summary>
        public int Turbulence { get; set; }

        /// <summary>获取或设置真空速。</summary>
        public int TrueAirSpeed { get; set; }

        /// <summary>获取或设置地速。</summary>
        public int GroundSpeed { get; set; }

        /// <summary>获取或设置磁航向。</summary>
        public int MagneticHeading { get; set; }

        /// <summary>获取或设置真航向。</summary>
        public int TrueHeading { get; set; }

        /// <summary>获取或设置磁航迹。</summary>
        public int MagneticTrak { get; set; }

        /// <summary>获取或设置真航迹。</summary>
        public int TrueTrack { get; set; }

        /// <summary>获取或设置累计的 CALVELIA 距离。</summary>
        public int AccumulatedCALVELIADistance { get; set; }

        /// <summary>获取或设置所需备用油量。</summary>
        public double MinimumRequiredContingencyFuel { get; set; }

        /// <summary>获取或设置所需最低油量。</summary>
        public double MinimumRequiredFuel { get; set; }

        /// <summary>获取或设置燃油流量。</summary>
        public double FuelFlow { get; set; }
        #endregion
    }
}
