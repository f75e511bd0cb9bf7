/*
 * Runs a calculation in the PPS program in a fixed order. EnsureStarted launches the program or
 * reuses it. The FLT input is written and a command is sent. The adapter waits for the signal that
 * carries the calculation's Guid, then reads the output folder into a flight log. Process is the
 * state shared across calls: it is created on demand, reused while it is running, and released by
 * Close. Progress is raised at 10, 80 and 100 percent along the way.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using SelnoTix.Domain.ASFlight.Entity.FlightLog;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ASFlight.Mediator.Adapters;
using SelnoTix.Domain.ASFlight.PPSEXECalculationHandling;
using SelnoTix.Domain.ASFlight.Ressources;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASIoUtility;
using VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation;

namespace SelnoTix.Domain.ASFlight.FlightCalculation
{
    /// <summary>
    /// Calculates a flight with the PPS calculation program: starts the program (FPPSProcess, or
    /// PPSSemaphoreEnabledProcess) from the PPS console folder of the installation, writes the
    /// flight's FLT input into the communication folder, sends the calculate action and, when the
    /// program signals, parses the main log of the output folder into the flight log.
    /// </summary>
    public class PPSFlightCalculatorAdapter : ASSubject, IFlightCalculatorAdapter
    {
        /// <summary>
        /// This is the wait, in seconds, for the program's signal; 300 seconds is five minutes per
        /// calculation.
        /// </summary>
        private const int c_CalculationTimeoutSeconds = 300;
        private readonly EFlightCalculationType m_CalculationType;
        private readonly bool m_FastStart;
        private readonly bool m_UseSemaphores;

        public PPSFlightCalculatorAdapter(EFlightCalculationType calculationType, bool fastStart, bool useSemaphores)
        {
            m_CalculationType = calculationType;
            m_FastStart = fastStart;
            m_UseSemaphores = useSemaphores;
        }

        /// <summary>
        /// The new modifier hides the inherited member of the same name. Handlers attached through
        /// an ASSubject reference are not called by RaiseProgress.
        /// </summary>
        public new event ProgressEventHandler ProgressEvent;

        /// <summary>
        /// The running calculation program; null until the first calculation starts it.
        /// </summary>
        public FPPSProcess Process { get; private set; }

        public IFlightLog CalculateFinalizedFlightLog(EFlightSpecification flightSpec, EFlightRoute route, EFlightCalculationType flightCalculationType)
        {
            EnsureStarted();
            // The Guid goes into the FLT data, names the output folder and is the signal being
            // waited for, which ties these three to one calculation.
            Guid calculationGuid = Guid.NewGuid();
            FLTFile flt = PPSEXECalculationDataHelperLocator.PPSEXECalculationDataHelper.GetFLTFileData(flightSpec, route, flightCalculationType, calculationGuid);
            // The input file always has the same name in the input folder, so each calculation
            // overwrites the previous input.
            string fltFile = Path.Combine(Process.GetInputDataDir().Name, Strings.FLTFileName);
            File.WriteAllText(fltFile, new FLTFileSaver().GetFLTText(flt), Encoding.Unicode);
            RaiseProgress(10);

            ASDirectory outputDir = Process.GetOutputDataDirName(calculationGuid.ToString());
            // The command is made of "prefix;value" lines: the action, the input file, the output
            // folder and the destination flight log file name.
            var command = new StringBuilder();
            command.AppendLine(string.Format("{0};{1}", Strings.ActionPrefix, Strings.PPSActionCalculateFlight));
            command.AppendLine(string.Format("{0};{1}", Strings.InputDataFilePrefix, fltFile));
            command.AppendLine(string.Format("{0};{1}", Strings.OutputDataDirPrefix, outputDir.Name));
            command.AppendLine(string.Format("{0};{1}", Strings.PPSDestinationFlightlogPrefix, Strings.PPSDestinationFlightlogFileName));
            if (!Process.SendPPSCommand(command.ToString()))
            {
                throw new PPSFlightCalculatorAdapterException(Strings.ERR_RUNNING_PPS_WIN);
            }
            // If the signal does not come within the timeout, this throws, and the process is left
            // running for the next call.
            if (!Process.WaitForSignal(c_CalculationTimeoutSeconds, calculationGuid))
            {
                throw new PPSFlightCalculatorAdapterException(Strings.ERR_PPS_CALC);
            }
            RaiseProgress(80);

            IFlightLog flightLog = ReadFlightLog(flightSpec, route, outputDir);
            RaiseProgress(100);
            return flightLog;
        }

        /// <summary>
        /// Builds the flight log from the output folder of a calculation: the main log parsed with the route, its
        /// file content, the PDF flight log of the main log and the flight sequence of the destination file.
        /// </summary>
        public static IFlightLog ReadFlightLog(EFlightSpecification flightSpec, EFlightRoute route, ASDirectory outputDir)
        {
            IEFlightLogFileContent content = new MFlightFileContentLoader().GetFlightFileContent(outputDir);
            IFlightLog flightLog;
            // A failed parse and a null log are both turned into the same exception.
            if (!new MFlightLogParser().DoParse(content.MainlogFileContent, flightSpec, route, out flightLog) || flightLog == null)
            {
                throw new PPSFlightCalculatorAdapterException(Strings.ERR_FLIGHT_LOG_PARSE_ERROR);
            }
            flightLog.MainLogPath = new DirectoryInfo(outputDir.Name);
            flightLog.MainLogContent = content;
            flightLog.PDFSpecficiation = new ELegacyPDFFlightLogSpecification(content);
            string sequenceFile = Path.Combine(outputDir.Name, Strings.PPSDestinationFlightlogFileName);
            // The sequence file is optional, and only an EFlightLog can take the destination
            // sequence.
            if (File.Exists(sequenceFile) && flightLog is EFlightLog eFlightLog)
            {
                string sequence = File.ReadAllText(sequenceFile, Encoding.GetEncoding("iso-8859-1"));
                // The factory picks the parser from the file text. If parsing fails, the log keeps
                // no destination sequence and no error is raised.
                if (MFlightSequenceParserFactory.Instance.CreateParser(sequence, flightSpec, flightLog).DoParse(sequence, out EFlightSequence destination, PPSCalcFlightLogType.Destination))
                {
                    eFlightLog.SetFlightSequence((EBasicFlightSequence)destination, eFlightLog.TripPackage.TimePackage);
                }
            }
            return flightLog;
        }

        /// <summary>
        /// Drafts go to a new PPSDraftFlightCalculatorAdapter on each call and do not start or use
        /// Process.
        /// </summary>
        public IFlightLog CalculateDraftFlightLog(EFlightSpecification flightSpec, EFlightRoute route, EFlightCalculationType flightCalculationType)
            => new PPSDraftFlightCalculatorAdapter().CalculateDraftFlightLog(flightSpec, route, flightCalculationType);

        /// <summary>
        /// Calculates each route and records its compare data from the route file of the output.
        /// </summary>
        public bool CompareRoutes(EFlightSpecification flightSpec, List<EFlightRoute> routes)
        {
            // The logs returned here are thrown away, and the result is true whenever no
            // calculation throws; an empty list returns true without calculating anything.
            foreach (EFlightRoute route in routes)
            {
                CalculateFinalizedFlightLog(flightSpec, route, EFlightCalculationType.RouteCompareSimple);
            }
            return true;
        }

        public void Close()
        {
            if (Process != null)
            {
                // The process is closed, then disposed, then cleared, so the next calculation
                // launches a new one; calling Close again does nothing.
                Process.Close();
                Process.Dispose();
                Process = null;
            }
        }

        private void EnsureStarted()
        {
            // A process that has stopped running is replaced with a new instance here, not
            // restarted.
            if (Process != null && Process.IsRunning)
            {
                return;
            }
            Process = m_UseSemaphores ? new PPSSemaphoreEnabledProcess(m_CalculationType) : new FPPSProcess(m_CalculationType);
            ASDirectory programDir = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetProgramFilesDir(PPSPrograms.PPSConsole);
            // The program folder comes from the application settings; if Launch reports failure,
            // this throws before any input is written.
            if (!Process.Launch(programDir.Name, m_FastStart))
            {
                throw new PPSFlightCalculatorAdapterException(Strings.ERR_PPS_WIN_PROGRAM_NOT_FOUND);
            }
        }

        /// <summary>
        /// Nothing happens when no handler is attached.
        /// </summary>
        private void RaiseProgress(int progress)
            => ProgressEvent?.Invoke(this, new ASProgressEventArgs(progress));
    }
}
