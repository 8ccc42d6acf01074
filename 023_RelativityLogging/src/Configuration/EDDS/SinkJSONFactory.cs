/*
 * Turns a stored sink type, name and JSON settings string into a sink configuration object.
 * GetSinkFromData picks a nested data class by type, deserializes the JSON into it and passes its
 * fields to the matching config constructor. DatabaseWriter serializes some of the same nested
 * classes when saving sinks, so their field names are the JSON keys on both sides. Any exception
 * while reading a sink is caught and reported through InternalLogger, and a NullSink is returned
 * instead.
 */
using System;
using Newtonsoft.Json;
using Relativity.AmbientData;
using Relativity.Logging.Tools;

namespace Relativity.Logging.Configuration.EDDS
{
    internal class SinkJSONFactory : ICreateSinks
    {
        public class DataGridData
        {
            public string DataGridEndPoint;
        }

        public class FileSystemData
        {
            public string LogFileLocation;
            /// <summary>
            /// Kept when the stored JSON has no MaxFileSizeInMB key, because deserialization starts
            /// from a new instance carrying this initializer.
            /// </summary>
            public int MaxFileSizeInMB = 1000;
        }

        public class SQLSinkData
        {
            public string ConnectionString;
            public string TableName;
            public string SchemaName;
        }

        public class LogentriesData
        {
            public string LogentriesToken;
        }

        public class TcpData
        {
            public string Host;
            public int Port;
        }

        public class SplunkData
        {
            public string CollectorUrl;
            public string HecToken;
        }

        private static readonly string _ERROR_READING_SINK = "Error reading sink {0}.  Sink ignored.";


        /// <summary>
        /// Starts from NullSink, which is returned unchanged for a type not handled by the switch
        /// or when any step throws. EDDSLogging ignores data entirely. If data is the JSON literal
        /// null, d is null and the field access throws into the catch.
        /// </summary>
        public Sink GetSinkFromData(SinkType type, string name, string data)
        {
            Sink sink = new NullSink();
            try
            {
                switch (type)
                {
                    case SinkType.EDDSLogging:
                        sink = new EddsLogSinkConfig(name);
                        break;
                    case SinkType.DataGrid:
                        {
                            var d = JsonConvert.DeserializeObject<DataGridData>(data);
                            // The endpoint must parse as an absolute URI; a null or malformed
                            // value throws, and the sink is replaced by NullSink with a logged
                            // message.
                            var dataGridEndPoint = new Uri(d.DataGridEndPoint);
                            sink = new DataGridSinkConfig(name, dataGridEndPoint);
                            break;
                        }
                    case SinkType.SQLServer:
                        {
                            var d = JsonConvert.DeserializeObject<SQLSinkData>(data);
                            sink = new SQLSinkConfig(name, d.ConnectionString, d.TableName, d.SchemaName);
                            break;
                        }
                    case SinkType.FileSystem:
                        {
                            var d = JsonConvert.DeserializeObject<FileSystemData>(data);
                            sink = new FileSinkConfig(name, d.LogFileLocation, d.MaxFileSizeInMB);
                            break;
                        }
                    case SinkType.Logentries:
                        {
                            var d = JsonConvert.DeserializeObject<LogentriesData>(data);
                            sink = new LogentriesSinkConfig(name, d.LogentriesToken);
                            break;
                        }
                    case SinkType.Tcp:
                        {
                            var d = JsonConvert.DeserializeObject<TcpData>(data);
                            sink = new TcpSinkConfig(name, d.Host, d.Port);
                            break;
                        }
                    case SinkType.Splunk:
                    {
                            var d = JsonConvert.DeserializeObject<SplunkData>(data);
                            sink = new SplunkSinkConfig(name, d.CollectorUrl, d.HecToken);
                            break;
                    }
                }
            }
            catch (Exception)
            {
                // Only the sink name is logged; the exception itself is dropped and the caller
                // still receives a sink object.
                InternalLogger.Write(String.Format(_ERROR_READING_SINK, name));
            }
            return sink;
        }
    }
}
