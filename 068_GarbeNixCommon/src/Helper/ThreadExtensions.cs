using System.Threading;

namespace GarbeNix.Common.Helper {

	public static class ThreadExtensions {

		public static void SafeAbort( this Thread thread ) {
			var usableThread = thread;
			if( usableThread != null ) {
				try {
					usableThread.Abort();
				}
				catch( ThreadStateException ) {
					// ignored since there's nothing we can do
					// and we're going to exit the method anyway
				}
			}
		}
	}
}
