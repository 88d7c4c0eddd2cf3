/*
 * Asks the SAP function Z_RFC_TRACKING_TIENDALINEA for the tracking rows of one order and copies
 * each row's FECHA and ESTATUS into cl_Periodo objects. ObtenTracking gets the connection settings
 * from cl_ParametrosSAP, passes the order as P_PEDIDO and reads table I_TRACKING. It returns a new
 * result object and leaves the instance it is called on unchanged. cError gives the outcome: empty
 * when rows came back, "Pedido no encontrado" when the table is empty, and "error" when any step
 * throws. In both failure cases Periodo is null.
 */
using SAP.Middleware.Connector;
using System;
using Microsoft.VisualBasic.CompilerServices;

namespace bc_Tracking
{
    public class cl_Periodo
    {
        public string FECHA { get; set; }
        public string ESTATUS { get; set; }
    }

    public class cl_Consume_Z_RFC_TRACKING_TIENDALINEA
    {
        private Cl_EscribeLog oLogs;

        public cl_Consume_Z_RFC_TRACKING_TIENDALINEA()
        {
            oLogs = new Cl_EscribeLog();
        }

        public cl_Periodo[] Periodo { get; set; }

        public string cError { get; set; }

        public cl_Consume_Z_RFC_TRACKING_TIENDALINEA ObtenTracking(string cPedido)
        {
            cl_Consume_Z_RFC_TRACKING_TIENDALINEA oTracking = new cl_Consume_Z_RFC_TRACKING_TIENDALINEA();
            cl_ParametrosSAP oParaSAP = new cl_ParametrosSAP();
            try
            {
                RfcConfigParameters parameters = oParaSAP.oObtenRfcConfigParameters();
                RfcDestination dest = RfcDestinationManager.GetDestination(parameters);
                IRfcFunction myFunc = dest.Repository.CreateFunction("Z_RFC_TRACKING_TIENDALINEA");
                myFunc.SetValue("P_PEDIDO", cPedido);
                myFunc.Invoke(dest);
                IRfcTable Tracking = myFunc.GetTable("I_TRACKING");
                if (Tracking.RowCount > 0)
                {
                    // The array is sized from RowCount, so Periodo[i] matches table row i; a table
                    // with two rows fills Periodo[0] and Periodo[1].
                    oTracking.Periodo = new cl_Periodo[Tracking.RowCount];
                    for (int contados = 0; contados < Tracking.RowCount; contados++)
                    {
                        oTracking.Periodo[contados] = new cl_Periodo();
                        oTracking.Periodo[contados].FECHA = Conversions.ToString(Tracking[contados].GetValue("FECHA"));
                        oTracking.Periodo[contados].ESTATUS = Conversions.ToString(Tracking[contados].GetValue("ESTATUS"));
                    }
                    oTracking.cError = "";
                }
                else
                {
                    oTracking.Periodo = null;
                    oTracking.cError = "Pedido no encontrado";
                }
                return oTracking;
            }
            catch (Exception ex)
            {
                // The exception is logged with the class and method names appended and is not
                // rethrown, so the caller learns of it only through cError.
                oLogs.Escribirlog(ex.Message + " : cl_Consume_Z_RFC_TRACKING_TIENDALINEA : ObtenTracking");
                oTracking.Periodo = null;
                oTracking.cError = "error";
                return oTracking;
            }
        }
    }
}
