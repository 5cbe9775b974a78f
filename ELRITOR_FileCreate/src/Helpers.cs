/*
 * Reads and writes the program's appSettings, and replaces database nulls with typed defaults.
 * ReadSetting goes through ConfigurationManager. WriteSetting and RemoveSetting load the XML of
 * the executing assembly's .config file through loadConfigDocument and getConfigFilePath, edit it,
 * and save it back. Failures are written to the ELRITORLog event log, and CheckDBNull uses
 * ObjectTypes to pick the value that stands in for DBNull.
 */
using System;
using System.Configuration;
using System.Diagnostics;
using System.Reflection;
using System.Xml;
using Microsoft.VisualBasic;

namespace ELRITOR_FileCreate
{
    internal static class Helpers
    {
        /// <summary>
        /// Selects the value CheckDBNull returns in place of DBNull.
        /// </summary>
        public enum ObjectTypes
        {
            typeString = 0,
            typeSingle = 1,
            typeDouble = 2,
            typeDate = 3,
            typeInterger = 4
        }

        public static string ReadSetting(string key)
        {
            // Refreshing first makes the next read load the section from disk again, so values
            // saved by WriteSetting since the last read are seen; a key that is not present yields
            // null.
            ConfigurationManager.RefreshSection("appSettings");

            return ConfigurationManager.AppSettings[key];
        }

        public static void WriteSetting(string key, string value)
        {
            XmlDocument doc = loadConfigDocument();

            // loadConfigDocument returns null only when the file is not found; that case is
            // already logged, and here it becomes an exception.
            if (doc == null)
            {
                throw new InvalidOperationException("No configuration file found.");
            }

            // retrieve the appsettings node
            XmlNode node = doc.SelectSingleNode("//appSettings");

            if (node == null)
            {
                throw new InvalidOperationException("appSettings section not found in config file.");
            }

            try
            {
                // select the 'add' element that contains the key
                XmlElement elem = (XmlElement)node.SelectSingleNode(string.Format("//add[@key='{0}']", key));

                if (elem != null)
                {
                    // add value for the key
                    elem.SetAttribute("value", value);
                }
                else
                {
                    // key was not found so create the 'add' element 
                    // and set it's key/value attributes 
                    elem = doc.CreateElement("add");
                    elem.SetAttribute("key", key);
                    elem.SetAttribute("value", value);
                    node.AppendChild(elem);
                }

                // The whole document is saved over the path it was loaded from; a failure here,
                // like any other in this block, is logged and rethrown.
                doc.Save(getConfigFilePath());
            }
            catch (Exception ex)
            {
                EventLog.WriteEntry("ELRITORLog", "There was an exception in the function, WriteSetting" + "\r\n" + ex.Message);
                throw;
            }
        }

        public static void RemoveSetting(string key)
        {
            XmlDocument doc = loadConfigDocument();

            // A missing config file is logged by loadConfigDocument, and holds no key to remove.
            if (doc == null)
            {
                return;
            }

            // retrieve the appsettings node
            XmlNode node = doc.SelectSingleNode("//appSettings");

            // The InvalidOperationException thrown for a missing section is not caught by the
            // handler below, so it reaches the caller.
            try
            {
                if (node == null)
                {
                    throw new InvalidOperationException("appSettings section not found in config file.");
                }

                // When no element has the key, SelectSingleNode returns null and RemoveChild fails
                // with a NullReferenceException, which the handler logs; the file is then not
                // saved.
                node.RemoveChild(node.SelectSingleNode(string.Format("//add[@key='{0}']", key)));
                doc.Save(getConfigFilePath());
            }
            catch (NullReferenceException ex)
            {
                EventLog.WriteEntry("ELRITORLog", string.Format("The key {0} does not exist.", key) + "\r\n" + ex.Message);
            }
        }

        private static XmlDocument loadConfigDocument()
        {
            XmlDocument doc = null;
            try
            {
                doc = new XmlDocument();
                // With no resolver, external DTDs and entities referenced by the file are not
                // fetched.
                doc.XmlResolver = null;
                doc.Load(getConfigFilePath());
                return doc;
            }
            catch (System.IO.FileNotFoundException ex)
            {
                EventLog.WriteEntry("ELRITORLog", "No configuration file found." + "\r\n" + ex.Message);
            }
            // Reached only after a FileNotFoundException; any other load error, such as malformed
            // XML, goes on to the caller.
            return null;
        }

        private static string getConfigFilePath()
        {
            // Every call logs the path. The result is the assembly file path with .config
            // appended, e.g. C:\svc\app.exe becomes C:\svc\app.exe.config.
            EventLog.WriteEntry("ELRITORLog", "Executing path " + Assembly.GetExecutingAssembly().Location + ".config");
            return Assembly.GetExecutingAssembly().Location + ".config";
        }

        public static object CheckDBNull(object objValue, ObjectTypes objType = ObjectTypes.typeString)
        {
            // Any value that is not DBNull is returned unchanged, with its own type.
            if (Information.IsDBNull(objValue))
            {
                switch (objType)
                {
                    case ObjectTypes.typeDate:
                        return null;

                    case ObjectTypes.typeDouble:
                        return 0.0;

                    case ObjectTypes.typeInterger:
                        return 0;

                    case ObjectTypes.typeSingle:
                        // Single also gets a boxed double 0.0, not a float; the callers convert it
                        // with Conversions.ToSingle.
                        return 0.0;

                    case ObjectTypes.typeString:
                        return "";
                }
            }
            else
            {
                return objValue;
            }
            // Reached only for a DBNull value paired with an ObjectTypes value outside the five
            // named ones.
            return null;
        }
    }
}
