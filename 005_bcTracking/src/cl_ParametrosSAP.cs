/*
 * Builds SAP .NET Connector RFC connection parameters from the tbl_ParametrosSAP table in the
 * local SQL CE database. oObtenRfcConfigParameters reads the table, copies ten named columns of
 * the first row into an RfcConfigParameters set and returns it. With no rows it returns an empty
 * set, and on any error it logs the message and returns null. The public properties are plain
 * holders for sales-force credentials, a token, a period and the same SAP connection fields;
 * oObtenRfcConfigParameters neither reads nor fills them.
 */
using SAP.Middleware.Connector;
using System;
using System.Data;
using System.Data.SqlServerCe;
using Microsoft.VisualBasic.CompilerServices;

namespace bc_Tracking
{
    public class cl_ParametrosSAP
    {
        /// <summary>
        /// Backing fields for the properties below; each property gets and sets its field with no
        /// checks, so the strings stay null and _Periodicidad stays 0 until a caller assigns them.
        /// </summary>
        private string _UsuarioForceSales;
        private string _PasswordForceSales;
        private string _Token;
        private int _Periodicidad;
        // SAP Connection
        private string _NAME;
        /// <summary>
        /// These fields share their names with the RFC parameter keys and table columns used in
        /// oObtenRfcConfigParameters, but they are set only through their properties.
        /// </summary>
        private string _ASHOST;
        private string _SYSNR;
        private string _SYSID;
        private string _USER;
        private string _PASSWD;
        private string _CLIENT;
        private string _LANG;
        private string _POOL_SIZE;
        private string _IDLE_TIMEOUT;
        private cl_Consultas oConsultas;
        /// <summary>
        /// Receives error text tagged with the class and method name.
        /// </summary>
        private Cl_EscribeLog oLogs;

        public cl_ParametrosSAP()
        {
            oConsultas = new cl_Consultas();
            oLogs = new Cl_EscribeLog();
        }

        public string UsuarioForceSales
        {
            get { return _UsuarioForceSales; }
            set { _UsuarioForceSales = value; }
        }

        public string PasswordForceSales
        {
            get { return _PasswordForceSales; }
            set { _PasswordForceSales = value; }
        }

        public string Token
        {
            get { return _Token; }
            set { _Token = value; }
        }

        public int Periodicidad
        {
            get { return _Periodicidad; }
            set { _Periodicidad = value; }
        }

        public string NAME
        {
            get { return _NAME; }
            set { _NAME = value; }
        }
        public string ASHOST
        {
            get { return _ASHOST; }
            set { _ASHOST = value; }
        }
        public string SYSNR
        {
            get { return _SYSNR; }
            set { _SYSNR = value; }
        }
        public string SYSID
        {
            get { return _SYSID; }
            set { _SYSID = value; }
        }
        public string USER
        {
            get { return _USER; }
            set { _USER = value; }
        }
        public string PASSWD
        {
            get { return _PASSWD; }
            set { _PASSWD = value; }
        }
        public string CLIENT
        {
            get { return _CLIENT; }
            set { _CLIENT = value; }
        }
        public string LANG
        {
            get { return _LANG; }
            set { _LANG = value; }
        }
        public string POOL_SIZE
        {
            get { return _POOL_SIZE; }
            set { _POOL_SIZE = value; }
        }
        public string IDLE_TIMEOUT
        {
            get { return _IDLE_TIMEOUT; }
            set { _IDLE_TIMEOUT = value; }
        }

        /// <summary>
        /// Returns a fresh parameter set on each call, so changes to the table show up on the next
        /// call; callers must check for null, which signals a failed read.
        /// </summary>
        public RfcConfigParameters oObtenRfcConfigParameters()
        {
            // parametros por defecto del SAP RFC
            RfcConfigParameters parameters = new RfcConfigParameters();
            // conecta a BD en CE
            cl_Consultas clConsultas = new cl_Consultas();
            SqlCeConnection con = clConsultas.ConectaBD();
            try
            {
                con.Open();
                DataTable TablaSql = new DataTable();
                // SELECT * brings back every column, and the name lookups below throw if any of
                // the ten expected columns is missing, which routes to the catch.
                SqlCeDataAdapter SqlSel = new SqlCeDataAdapter("SELECT * FROM tbl_ParametrosSAP", con);
                SqlSel.Fill(TablaSql);
                // When there are several rows only row 0 is used; with none, the empty parameter
                // set is returned as is.
                if (TablaSql.Rows.Count > 0)
                {
                    // Each value is converted to a string because RfcConfigParameters stores its
                    // entries as strings, even for numeric settings such as SYSNR or POOL_SIZE.
                    parameters.Add("NAME", Conversions.ToString(TablaSql.Rows[0]["NAME"]));
                    parameters.Add("ASHOST", Conversions.ToString(TablaSql.Rows[0]["ASHOST"]));
                    parameters.Add("SYSNR", Conversions.ToString(TablaSql.Rows[0]["SYSNR"]));
                    parameters.Add("SYSID", Conversions.ToString(TablaSql.Rows[0]["SYSID"]));
                    parameters.Add("USER", Conversions.ToString(TablaSql.Rows[0]["USER"]));
                    parameters.Add("PASSWD", Conversions.ToString(TablaSql.Rows[0]["PASSWD"]));
                    parameters.Add("CLIENT", Conversions.ToString(TablaSql.Rows[0]["CLIENT"]));
                    parameters.Add("LANG", Conversions.ToString(TablaSql.Rows[0]["LANG"]));
                    parameters.Add("POOL_SIZE", Conversions.ToString(TablaSql.Rows[0]["POOL_SIZE"]));
                    parameters.Add("IDLE_TIMEOUT", Conversions.ToString(TablaSql.Rows[0]["IDLE_TIMEOUT"]));
                }
                con.Close();
                return parameters;
            }
            catch (Exception ex)
            {
                // The message is logged and null returned, so a failure never escapes this method
                // as an exception.
                oLogs.Escribirlog(ex.Message + " - cl_ParametrosSAP - oObtenRfcConfigParameters");
                return null;
            }
            finally
            {
                // The finally block closes the connection on the error path too; after the Close
                // in the try block this second call finds it already closed.
                con.Close();
            }
        }
    }
}
