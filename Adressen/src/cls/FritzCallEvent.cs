using System.Globalization;

namespace Adressen.cls
{
    /// <summary>Kind of a line of the FRITZ!Box call monitor (TCP port 1012).</summary>
    public enum FritzCallEventType
    {
        /// <summary>RING: an incoming call rings.</summary>
        Incoming,
        /// <summary>CALL: an outgoing call is dialled.</summary>
        Outgoing,
        /// <summary>CONNECT: a call was answered.</summary>
        Connected,
        /// <summary>DISCONNECT: a call ended.</summary>
        Disconnected
    }

    /// <summary>One event of the FRITZ!Box call monitor, parsed from one line the box sends.</summary>
    public class FritzCallEvent
    {
        public FritzCallEventType Type { get; private set; }

        /// <summary>Time the box stamped on the line.</summary>
        public DateTime Timestamp { get; private set; }

        /// <summary>RING: the caller; CALL: the own number used; CONNECT: the other party.</summary>
        public string CallerNumber { get; private set; } = string.Empty;

        /// <summary>RING: the own number that was called; CALL: the number dialled.</summary>
        public string CalledNumber { get; private set; } = string.Empty;

        /// <summary>True when the box sent no number for the other party of an incoming or answered call.</summary>
        public bool IsAnonymous =>
            (Type == FritzCallEventType.Incoming || Type == FritzCallEventType.Connected) && CallerNumber.Length == 0;

        /// <summary>
        /// Parses a call-monitor line:
        /// <c>dd.MM.yy HH:mm:ss;RING;id;caller;called;line;</c>, <c>…;CALL;id;extension;own;called;line;</c>,
        /// <c>…;CONNECT;id;extension;number;</c>, <c>…;DISCONNECT;id;seconds;</c>.
        /// Returns null for a line that is none of these.
        /// </summary>
        public static FritzCallEvent? Parse(string line)
        {
            string[] fields = line.Trim().Split(';');
            if (fields.Length < 4 ||
                !DateTime.TryParseExact(fields[0], "dd.MM.yy HH:mm:ss", CultureInfo.InvariantCulture,
                                        DateTimeStyles.None, out DateTime timestamp))
                return null;

            var evt = new FritzCallEvent { Timestamp = timestamp };
            switch (fields[1])
            {
                case "RING" when fields.Length >= 5:
                    evt.Type = FritzCallEventType.Incoming;
                    evt.CallerNumber = fields[3];
                    evt.CalledNumber = fields[4];
                    break;
                case "CALL" when fields.Length >= 6:
                    evt.Type = FritzCallEventType.Outgoing;
                    evt.CallerNumber = fields[4];
                    evt.CalledNumber = fields[5];
                    break;
                case "CONNECT" when fields.Length >= 5:
                    evt.Type = FritzCallEventType.Connected;
                    evt.CallerNumber = fields[4];
                    break;
                case "DISCONNECT":
                    evt.Type = FritzCallEventType.Disconnected;
                    break;
                default:
                    return null;
            }
            return evt;
        }
    }
}
