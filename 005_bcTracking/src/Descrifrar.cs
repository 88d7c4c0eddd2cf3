/*
 * Checks whether a Base64 token decrypts to the value stored in the local SQL CE database.
 * Desencriptar first has DatosDeCifrado load the key column of tbl_parametrosSAP into myKey,
 * hashes that key with MD5 to get a TripleDES key, and decrypts the text in ECB mode. It then
 * compares the ASCII result with the Clave column returned by Clave(). Each helper opens its own
 * connection through cl_Consultas and reads only the first row, and errors are written to the log.
 */
using bc_Tracking;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Data;
using System.Data.SqlServerCe;
using System.Linq;
using System.Security.Cryptography;

namespace bc_Tracking
{
    public class Descrifrar
    {
        /// <summary>
        /// des and hashmd5 are created once and reused on every call, while myKey is reloaded from
        /// the database at the start of each Desencriptar call.
        /// </summary>
        private Cl_EscribeLog oLogs;
        private TripleDESCryptoServiceProvider des;
        private MD5CryptoServiceProvider hashmd5;
        private string myKey;

        public Descrifrar()
        {
            oLogs = new Cl_EscribeLog();
            des = new TripleDESCryptoServiceProvider();
            hashmd5 = new MD5CryptoServiceProvider();
        }

        /// <summary>
        /// Returns true only when the decrypted text equals the stored Clave value exactly; the
        /// comparison is binary, so case matters.
        /// </summary>
        public bool Desencriptar(string texto)
        {
            try
            {
                bool functionReturnValue = default;
                string Desencriptado;
                byte[] buff;
                ICryptoTransform rdes;
                // Obtiene la clave de encriptado
                DatosDeCifrado();
                // Empty or whitespace-only input stops here, before the key is hashed or the text
                // decoded.
                if (Operators.CompareString(Strings.Trim(texto), "", false) == 0)
                {
                    functionReturnValue = Conversions.ToBoolean("");
                    return functionReturnValue;
                }
                // MD5 always yields 16 bytes whatever the length of myKey, which TripleDES takes
                // as a two-part key. The key must be set before CreateDecryptor, because the
                // transform is built from the key in place at that moment.
                des.Key = hashmd5.ComputeHash(new System.Text.UnicodeEncoding().GetBytes(myKey));
                des.Mode = CipherMode.ECB;
                rdes = des.CreateDecryptor();
                // Input that is not valid Base64 throws here, and a wrong key usually makes
                // TransformFinalBlock throw on bad padding; both end in the catch and give false.
                buff = Convert.FromBase64String(texto);
                // ASCII decoding turns any byte above 127 into '?', so only a plain ASCII Clave
                // value can match.
                Desencriptado = System.Text.Encoding.ASCII.GetString(rdes.TransformFinalBlock(buff, 0, buff.Length));
                if (Operators.CompareString(Desencriptado, Clave(), false) == 0)
                {
                    functionReturnValue = true;
                    return functionReturnValue;
                }
                else
                {
                    functionReturnValue = Conversions.ToBoolean("");
                    return functionReturnValue;
                }
            }
            catch (Exception ex)
            {
                oLogs.Escribirlog(ex.Message + "-Descrifrar-Desencriptar");
                return false;
            }
        }

        /// <summary>
        /// Sets myKey from the first row's Lave column, or to "" when the table has no rows; if the
        /// query throws, myKey keeps whatever it held before.
        /// </summary>
        private void DatosDeCifrado()
        {
            SqlCeConnection con;
            cl_Consultas clConsultas = new cl_Consultas();
            con = new SqlCeConnection();
            con = clConsultas.ConectaBD();
            try
            {
                con.Open();
                SqlCeDataAdapter SqlSel;
                DataTable TablaSql = new DataTable();
                SqlSel = new SqlCeDataAdapter();
                SqlSel = new SqlCeDataAdapter("SELECT Lave FROM tbl_parametrosSAP", con);
                SqlSel.Fill(TablaSql);
                // The connection can be closed before the rows are read because Fill has already
                // copied them into TablaSql.
                con.Close();
                if (TablaSql.Rows.Count > 0)
                {
                    myKey = Conversions.ToString(TablaSql.AsEnumerable().ElementAtOrDefault(0)[0]);
                }
                else
                {
                    myKey = "";
                }
            }
            catch (Exception ex)
            {
                oLogs.Escribirlog(ex.Message + "-Descrifrar-DatosDeCifrado");
            }
        }

        /// <summary>
        /// Returns the first row's Clave column, "" when the table is empty, and null when the
        /// query throws.
        /// </summary>
        private string Clave()
        {
            SqlCeConnection con;
            cl_Consultas clConsultas = new cl_Consultas();
            con = new SqlCeConnection();
            con = clConsultas.ConectaBD();
            try
            {
                con.Open();
                SqlCeDataAdapter SqlSel;
                DataTable TablaSql = new DataTable();
                SqlSel = new SqlCeDataAdapter();
                SqlSel = new SqlCeDataAdapter("SELECT Clave FROM tbl_parametrosSAP", con);
                SqlSel.Fill(TablaSql);
                con.Close();
                if (TablaSql.Rows.Count > 0)
                {
                    return Conversions.ToString(TablaSql.AsEnumerable().ElementAtOrDefault(0)[0]);
                }
                else
                {
                    return "";
                }
            }
            catch (Exception ex)
            {
                oLogs.Escribirlog(ex.Message + "-Descrifrar-Clave");
                return null;
            }
        }
    }
}
