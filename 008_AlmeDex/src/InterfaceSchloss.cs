/*
 * Contract for serial key readers: HandleIncomingData decodes a read, and HandleOutgoingData may
 * reply.
 */
namespace AlmeDex
{
	internal interface InterfaceSchloss
	{
		string HandleIncomingData();
		string HandleOutgoingData();
	}
}
