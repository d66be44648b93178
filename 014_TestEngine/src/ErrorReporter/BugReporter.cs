using System.Collections.Concurrent;
using System.Diagnostics;
using System.Threading;

namespace ErrorReporter
{
	/// <summary>
	/// The log that a host hands to the engine: named queues of log records. Each record is also
	/// written to the trace listeners, tagged with its queue's name.
	/// </summary>
	public class BugReporter
	{
		private readonly ConcurrentDictionary<int, string> queueNames = new ConcurrentDictionary<int, string>();

		private readonly ConcurrentDictionary<int, ConcurrentQueue<string>> queues = new ConcurrentDictionary<int, ConcurrentQueue<string>>();

		private int lastQueueId;

		/// <summary>
		/// Opens a queue for one source and returns the id that EnQueueData takes.
		/// </summary>
		public int CreateQueue(string sourceName)
		{
			int queueId = Interlocked.Increment(ref lastQueueId);
			queueNames[queueId] = sourceName;
			queues[queueId] = new ConcurrentQueue<string>();
			return queueId;
		}

		public void EnQueueData(int queueId, string data)
		{
			queues[queueId].Enqueue(data);
			Trace.WriteLine(data, queueNames[queueId]);
		}
	}
}
