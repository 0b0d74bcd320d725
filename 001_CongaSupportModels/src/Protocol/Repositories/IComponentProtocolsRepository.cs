/*
 * Read-only repository declaring only a query for component protocols between a start and an end
 * date.
 */
using System;
using System.Collections.Generic;

namespace CongaSupportModels.Protocol.Repositories
{
  public interface IComponentProtocolsRepository
  {
    IList<ComponentProtocol> GetComponentProtocols(DateTime startDate, DateTime endDate);
  }
}
