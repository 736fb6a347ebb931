/*
 * Event data that carries one exception, stored by the constructor and read back through Error().
 */
using System;

public class ExceptionEventArgs : EventArgs
    {
        private Exception error;

        public ExceptionEventArgs(Exception exception)
        {
            error = exception;
        }

        public Exception Error()
        {
            return error;
        }
    }
