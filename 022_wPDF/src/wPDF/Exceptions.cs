/*
 * Defines three Exception subclasses that only pass a message to the base, so callers can catch
 * each case by its type.
 */
using System;
namespace wPDF {
public class PDFOpenException : Exception {
        public PDFOpenException(string text):base(text) {}
        }
public class PDFNoPageException : Exception {
        public PDFNoPageException(string text):base(text) {}
        }
public class PDFFileInUseException : Exception {
        public PDFFileInUseException(string text):base(text) {}
        }
}
